// PostLetterFields.cs and FieldSpecificationUtil.cs import GALRIRIX.Common.Plugable and use none
// of its types; GALRIRIX.Common holds no such namespace, so it is declared here for them.
namespace GALRIRIX.Common.Plugable
{
}
