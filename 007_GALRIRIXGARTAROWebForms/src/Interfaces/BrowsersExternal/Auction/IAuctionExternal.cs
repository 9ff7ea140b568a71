namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Auction
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IAuctionExternal
    {
        void global_external_GARTARO_SaveBiddings(string val);

        string global_external_GARTARO_LoadBiddings();

        string global_external_GARTARO_GetKMObjects();

        string global_external_GARTARO_GetProcedureData();

        void OnCreateNewAuction();

        void OpenUrl(string val);
    }
}
