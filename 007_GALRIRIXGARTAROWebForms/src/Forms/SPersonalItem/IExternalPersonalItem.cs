/*
 * Declares a personal-item form's view name, view content and a form loader returning a string.
 */
namespace GALRIRIX.GARTARO.WebForms.Forms.SPersonalItem
{
    public interface IExternalPersonalItem
    {
        string GetViewName();
        string GetViewContent();

        string LoadPersonalItemForm();
    }
}
