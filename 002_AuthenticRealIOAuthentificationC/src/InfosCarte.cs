/*
 * Holds the card holder's details: surname, given name, profile and Crpcen value. The constructor
 * sets them once and they cannot change afterwards.
 */
namespace Authentic.Real.IO.Authentification.CarteAPuce
{
    public class InfosCarte
    {
        public string Nom { get; }
        public string Prenom { get; }
        public E_PROFILE Profile { get; }
        public string Crpcen { get; }

        public InfosCarte( string pNom, string pPrenom, E_PROFILE pProfile, string pCrpcen )
        {
            Nom = pNom;
            Prenom = pPrenom;
            Profile = pProfile;
            Crpcen = pCrpcen;
        }

        /// <summary>
        /// By declaration order COLLABORATEUR is 0, so it is also the value of an unset E_PROFILE.
        /// </summary>
        public enum E_PROFILE { COLLABORATEUR, NOTAIRE }
    }
}
