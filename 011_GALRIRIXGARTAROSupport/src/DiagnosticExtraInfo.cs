/*
 * Holds what one diagnostic report carries: user, product and version, exception details, optional
 * module and extra text, and the paths of files to attach. DiagnosticAPI.Send reads it to build
 * the posted form.
 */
using System;
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.Support
{
    public class DiagnosticExtraInfo
    {
        public DiagnosticExtraInfo(String User, String Product, String ProductVersion)
        {
            this.User = User;
            this.Product = Product;
            this.ProductVersion = ProductVersion;
            this.Files = new List<String>();
        }

        /// <summary>
        /// Uses empty strings so that User, Product and ProductVersion start non-null.
        /// </summary>
        public DiagnosticExtraInfo() :
            this(String.Empty, String.Empty, String.Empty)
        {
        }

        private String m_User;
        public String User { get { return m_User; } set { m_User = value; } }

        private String m_Product;
        public String Product { get { return m_Product; } set { m_Product = value; } }

        private String m_ProductVersion;
        public String ProductVersion { get { return m_ProductVersion; } set { m_ProductVersion = value; } }

        private IList<String> m_Files;

        /// <summary>
        /// Set only by the constructor to a new list, so it is never null; callers add file paths
        /// to it rather than replace it.
        /// </summary>
        public IList<String> Files
        {
            get { return m_Files; }
            private set { m_Files = value; }
        }

        /// <summary>
        /// These fields stay null unless assigned, and a null one is posted as an empty value.
        /// </summary>
        public String Exception_ClassName;
        public String Exception_Message;
        public String Exception_StackTrace;
        public String ContractNumber;
        public String Module;
        public String ExtraInfo;
    }
}
