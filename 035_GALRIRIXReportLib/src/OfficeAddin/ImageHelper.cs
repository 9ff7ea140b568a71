/*
 * Loads an embedded image from the assembly of a given type, resolving the name under that type's
 * namespace, and returns null when no such resource exists.
 */
using System;
using System.IO;
using System.Drawing;
using System.Reflection;
using Microsoft.Win32;
namespace GALRIRIX.ReportLib.OfficeAddin
{
    public class ImageHelper
    {
        private ImageHelper() { }
        public static Image LoadImageFromResurce(Type _type, string name)
        {
            Assembly assem = _type.Assembly;
            Stream imageStream = assem.GetManifestResourceStream(_type, name);
            if (imageStream == null) return null;
            return Image.FromStream(imageStream);
        }
    }
}
