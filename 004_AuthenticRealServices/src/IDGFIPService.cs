namespace Authentic.Real.Services
{
    /// <summary>
    /// Implementations write the list to the file the caller names and report success as a bool.
    /// </summary>
    public interface IDGFIPService
    {

        /// <summary>
        /// Méthode permettant de récupérer la liste des départements/Communes/projet
        /// </summary>
        /// <param name="pFichierDest">Fichier de destination pour l'enregistrement</param>
        /// <returns>true/false</returns>
        bool GetListe(string pFichierDest);

    }
}
