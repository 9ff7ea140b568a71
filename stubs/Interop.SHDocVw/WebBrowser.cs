// Stand-in for SHDocVw (the interop assembly of the IE WebBrowser ActiveX control): only the
// theater-mode event that 001's Browser hooks. No ActiveX object exists here, so nothing raises it.
namespace SHDocVw
{
	public delegate void DWebBrowserEvents2_OnTheaterModeEventHandler(bool TheaterMode);

	public interface WebBrowser
	{
		event DWebBrowserEvents2_OnTheaterModeEventHandler OnTheaterMode;
	}
}
