/*
 * Holds one incoming and one outgoing numbering settings object, each created on first access and
 * reused after that; there are no setters, so callers change the returned objects in place.
 */
namespace GALRIRIX.Economic.Subjects.Mock
{
  /// <summary>
  /// FullNumberingSettingsMock
  /// </summary>
  public class FullNumberingSettings: IFullNumberingSettings
  {
    private INumberingSettings _IncomingNumberingSettings;
    private INumberingSettings _OutcomingNumberingSettings;

    #region / Реализация IFullNumberingSettings /

    public INumberingSettings IncomingNumberingSettings
    {
      get
      {
        if (_IncomingNumberingSettings == null) _IncomingNumberingSettings = new NumberingSettings();
        return _IncomingNumberingSettings;
      }
    }

    public INumberingSettings OutcomingNumberingSettings
    {
      get
      {
        if (_OutcomingNumberingSettings == null) _OutcomingNumberingSettings = new NumberingSettings();
        return _OutcomingNumberingSettings;
      }
    }
    #endregion
  }
}
