// Stand-in for SHDocVw (the interop assembly of the IE WebBrowser ActiveX control): only the
// theater-mode and navigate-error events that 001's Browser hooks. No ActiveX object exists here, so nothing raises it.
namespace SHDocVw
{
	public delegate void DWebBrowserEvents2_OnTheaterModeEventHandler(bool TheaterMode);
	public delegate void DWebBrowserEvents2_NavigateErrorEventHandler(object pDisp, ref object URL, ref object Frame, ref object StatusCode, ref bool Cancel);

	public interface WebBrowser
	{
		event DWebBrowserEvents2_OnTheaterModeEventHandler OnTheaterMode;
		event DWebBrowserEvents2_NavigateErrorEventHandler NavigateError;
	}
}
