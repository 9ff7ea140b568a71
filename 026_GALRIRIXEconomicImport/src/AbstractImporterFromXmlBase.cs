/*
 * Base for importers that read from an XML string, which is held in m_XmlString for the subclass's
 * Do.
 */
namespace GALRIRIX.Economic.Import
{
    public abstract class AbstractImporterFromXmlBase : AbstractImporterBase
    {
        protected string m_XmlString;
        public AbstractImporterFromXmlBase(IImporterResolve importer_resolve , string xmlstring)
            : base(importer_resolve)
        {
            m_XmlString = xmlstring;
        }
        public override abstract void Do();
    }
}
