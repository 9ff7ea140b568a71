/*
 * Import settings that also carry the massa item type used to pick the matching parser set.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class ImportSettingsMassa : ImportSettings
    {
        private Type _TypeMassa;
        public Type TypeMassa
        {
            get { return _TypeMassa; }
            set { _TypeMassa = value; }
        }

        public ImportSettingsMassa(Type type_massa)
        {
            TypeMassa = type_massa;
        }
    }
}
