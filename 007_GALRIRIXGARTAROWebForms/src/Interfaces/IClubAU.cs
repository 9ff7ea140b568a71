namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IClubAU
    {
        void SaveAuthData(string eMailChanged, string passChanged, bool autoLoginChanged, bool rememberChanged);

        void ExternalAuthIsSuccess();

        System.Drawing.Point GetMinimumFormSize();

        void UnsubscribeOnStandartResize();

        void SubscribeOnStandartResize();
    }
}
