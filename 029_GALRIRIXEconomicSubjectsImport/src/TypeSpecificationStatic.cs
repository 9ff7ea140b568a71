/*
 * Checks whether a file extension belongs to one of the supported import file types.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.Xls;
using GALRIRIX.Economic.Import.CSVTools;


namespace GALRIRIX.Economic.Subjects.Import
{
    public abstract class TypeSpecificationStatic

    {
        /// <summary>
        /// Both sides are trimmed and lowercased, and the input matches with or without a leading
        /// dot. For example, " XLS " and ".xls" both match a specification whose Extension is
        /// "xls". Non-file specifications are skipped, and a null extension throws
        /// NullReferenceException.
        /// </summary>
        public static bool IsExtensionOfImport(string extension)
        {
            extension = extension.Trim().ToLower();
            foreach (object preset in Settings.PossibilitiesStatic)
            {
                if (preset is FileTypeSpecification)
                {
                    string f = (preset as FileTypeSpecification).Extension.Trim().ToLower();
                    if (extension == f || extension == '.' + f)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

    }
}
