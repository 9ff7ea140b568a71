/*
 * Numbering state for one document flow: the template, a running number, a per-year number and the
 * time of the last generation. The copy constructor fills a new instance from any
 * INumberingSettings through NumberingSettingsUtil.
 */
using System;
using GALRIRIX.Economic.Subjects.NumberingProcessor;

namespace GALRIRIX.Economic.Subjects.Mock
{
  /// <summary>
  /// NumberingSettings
  /// </summary>
  public class NumberingSettings: INumberingSettings, INumbers
  {
    #region INumberingSettings members

    public string Template
    {
      get{ return _Template; }
      set{  _Template=value; }  
    }

    /// <summary>
    /// A new instance starts with the template "%NN%" and both counters at 1.
    /// </summary>
    private string _Template = "%NN%";


    public int LastNumber
    {
      get{ return _LastNumber; }
      set{  _LastNumber=value; }  
    }

    private int _LastNumber = 1;


    public int YearLastNumber
    {
      get{ return _YearLastNumber; }
      set{  _YearLastNumber=value; }  
    }

    private int _YearLastNumber = 1;


    public DateTime LastGenerationTime
    {
      get{ return _LastGenerationTime; }
      set{  _LastGenerationTime=value; }  
    }

    /// <summary>
    /// MinValue marks that no number has been generated yet.
    /// </summary>
    private DateTime _LastGenerationTime = DateTime.MinValue;


    #endregion
    #region / Конструкторы по умолчанию /
    public NumberingSettings() : base()
    {
    }
    public NumberingSettings(INumberingSettings ns) : base()
    {
      // Defaults are assigned first by the field initialisers and are then overwritten by whatever
      // CopyFromTo copies from ns.
      NumberingSettingsUtil.CopyFromTo(ns, this);
    }
    #endregion

  }
}
