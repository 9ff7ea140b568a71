/*
 * Declares an address dialog's view name, view content, and OK-close taking a result string.
 */
namespace GALRIRIX.GARTARO.WebForms.Forms.Base.Address
{
    public interface IExternalAddressDialog
    {
        string GetViewName();
        
        string GetViewContent();

        void OKCloseForm(string okResult);
    }
}
