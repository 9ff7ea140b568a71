/*
 * Checks whether a file extension is one the massa import accepts, using the file types listed in
 * massa Settings.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.Xls;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public abstract class TypeSpecificationStatic
    {
        public static bool IsExtensionOfImport(string extension)
        {
            string ext = extension.Trim().ToLower();
            foreach (var ps in Settings.PossibilitiesStatic)
            {
                if (ps is FileTypeSpecification)
                {
                    string extps = (ps as FileTypeSpecification).Extension.Trim().ToLower();
                    // Matches with or without a leading dot, ignoring case and surrounding spaces.
                    // A null extension throws on Trim.
                    if (ext == extps || ext == '.' + extps) return true;
                }
            }
        	return false;
        }
    }

}
