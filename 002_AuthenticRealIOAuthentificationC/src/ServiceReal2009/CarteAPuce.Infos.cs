namespace Authentic.Real.IO.Authentification.CarteAPuce.ServiceReal2009
{
    public partial class CarteAPuce
    {
        /// <summary>
        /// Ce que ServiceReal2009.exe rend de la carte : son DN (le code CRPCEN, entre parenthèses
        /// dans le DN du certificat) et le profil (code retour 1 pour un notaire). Le nom et le
        /// prénom du titulaire ne passent pas par le programme et restent vides.
        /// </summary>
        public InfosCarte GetInfos()
        {
            return new InfosCarte( string.Empty, string.Empty, IsNotaire ? InfosCarte.E_PROFILE.NOTAIRE : InfosCarte.E_PROFILE.COLLABORATEUR, Dn );
        }
    }
}
