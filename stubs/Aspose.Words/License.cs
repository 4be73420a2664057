// Stand-in for Aspose.Words' License. The licence check stays in force: a missing file is not found,
// and no file is a valid licence here, as none can carry the vendor's signature. Documents are then
// made in evaluation mode (see Document.Save).
using System;
using System.IO;

namespace Aspose.Words
{
    public class License
    {
        public void SetLicense(string licenseName)
        {
            if (!File.Exists(licenseName)) throw new FileNotFoundException("Cannot find license '" + licenseName + "'.", licenseName);
            throw new InvalidOperationException("The license is not valid for this product.");
        }
    }
}
