/*
 * Wires the account-transaction import wizard: it holds the import Settings and supplies the
 * concrete steps and importer that the base assembly asks for. SetHome stores the import settings
 * and then sets OrigHome, whose setter wraps the original home in a Smart.Home using those
 * settings' Checker. ConflictResolver is only stored and handed back.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
  public class StepAssembly : StepAssemblyBase
  {
    /// <summary>
    /// A fresh Settings exists from construction; the setter stores null when given a SettingsBase
    /// of another type, because of the as cast.
    /// </summary>
    Settings InstanceSettings = new Settings();
    override protected SettingsBase Settings
    {
      get
      {
        return InstanceSettings;
      }
      set
      {
        InstanceSettings = value as Settings;
      }
    }

    public StepAssembly()
    {
    }

    public StepAssembly(ImportSettings import_settings) : base(import_settings)
    {
    }

    protected override Step_FileName Create_Step_FileName()
    {
      return new Step_FileName(InstanceSettings);
    }

    protected override Step_ChooseTable Create_Step_ChooseTable()
    {
      return new Step_ChooseTable();
    }

    protected override Step_FormatForColumnsBase Create_Step_FormatForColumns()
    {
      return new Step_FormatForColumns();
    }

    protected override Step_ParseRowsBase Create_Step_ParseRows()
    {
      return new Step_ParseRows();
    }

    protected override Step_ImportProcess Create_Step_ImportProcess()
    {
      return new Step_ImportProcess();
    }

    protected override Step_ConflictsBase Create_Step_Conflicts()
    {
      return new Step_ConflictsBase();
    }

    protected override AbstractImporterBase Create_Importer(IHomeBase home, 
      System.Collections.IEnumerable source, int count)
    {
      // The home is cast to IHome, so a home of any other kind throws InvalidCastException here.
      return new ImporterFromObjects((IHome)home, source, count);
    }

    IResolver cr;
    public override IResolver ConflictResolver
    {
      get
      {
        return cr;
      }
      set
      {
        cr = value;
      }
    }

    protected override void ApplyConflicts()
    {
    }

    public void SetHome(IImportSettings import_settings)
    {
      // This must come first, because the OrigHome setter reads ImportSettings.Checker.
      this.ImportSettings = import_settings;
      this.OrigHome = import_settings.Home;
    }

    public IHomeBase OrigHome
    {
      get
      {
        return m_OrigHome;
      }
      set
      {
        m_OrigHome = value;
        // Every assignment replaces the wrapper, so m_Home always wraps the latest original home.
        m_Home = new Smart.Home((IHome)m_OrigHome, this.ImportSettings.Checker);
      }
    }
  }
}
