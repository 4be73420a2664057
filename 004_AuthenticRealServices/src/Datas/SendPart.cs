/*
 * Pairs a name with a FileInfo as one part for ITeleacteService.SendMessage's pParts list.
 */
using System.IO;

namespace Authentic.Real.Services.Datas
{
    public class SendPart
    {
        // Propriétés
        public string PartName { get; set; }
        public FileInfo PartPathFile { get; set; }
        
        /// <summary>
        /// Constructeur de la classe SendPart
        /// </summary>
        public SendPart(string pName, FileInfo pPathFile)
        {
            // Values are stored as given, with no null or existence check.
            PartName = pName;
            PartPathFile = pPathFile;
        }
    }
}
