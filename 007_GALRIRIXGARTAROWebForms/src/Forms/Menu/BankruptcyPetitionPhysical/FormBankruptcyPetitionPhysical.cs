/*
 * Hosts the citizen bankruptcy petition page for one manager procedure and serves its script
 * calls. The constructor loads the procedure row; an optional JSON draft is checked on Load before
 * the page opens, and the page pulls it back through LoadJson. Script calls import the petition
 * into the procedure, save or load it as an .asb file, print it, send it on through Arbitr, and
 * read SRO, debtor and court details as JSON. A successful import records TargetManProc, which
 * makes a confirmed close return an OK dialog result.
 */
using System;
using System.ComponentModel;
using System.Data.OleDb;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Data.Model;
using GALRIRIX.GARTARO.Interop;
using GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization;
using GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Arbitr;
using GALRIRIX.GARTARO.WebForms.Helpers;
using GALRIRIX.Common.Sys;
using log4net;

namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical
{
    [ComVisible(true)]
    public class FormBankruptcyPetitionPhysical : WebBrowserFormBase
    {
        private readonly log4net.ILog _log = LogManager.GetLogger(typeof(FormBankruptcyPetitionPhysical));
        /// <summary>
        /// First row of the procedure lookup; the constructor fails if the id matches no procedure.
        /// Its ids feed the import, SendToArbitr and the info getters.
        /// </summary>
        private readonly ManagerProcedureDS.ManagerProcedureRow _manProc;
        /// <summary>
        /// Выполнялся ли уже импорт хоть раз
        /// </summary>
        private bool m_IsDataExported;
        /// <summary>
        /// Результирующая процедура
        /// </summary>
        public ManagerProcedureDS.ManagerProcedureRow TargetManProc = null;

        /// <summary>
        /// Draft passed by the second constructor; empty means none. Load resets it to empty when
        /// it does not parse as JSON, so LoadJson then returns empty instead of unparsable text.
        /// </summary>
        private string _json = string.Empty;

        public FormBankruptcyPetitionPhysical(Guid manProcId)
        {
            InitializeComponent();

            _manProc =
                ManagerProcedureBO.GetByManProcId(manProcId, null).ManagerProcedure[0];


            // Script errors from the petition page are hidden from the user.
            _webBrowser.ScriptErrorsSuppressed = true;
        }

        /// <summary>
        /// The chained constructor loads the procedure first. The draft only has to be set before
        /// Load, where it is validated and the page is opened.
        /// </summary>
        public FormBankruptcyPetitionPhysical(Guid manProcId, String json)
            : this(manProcId)
        {
            _json = json;
        }

        #region Scripting methods

        public override string GetFormName()
        {
            return "BankruptcyPetitionPhysical";
        }

        public override void CloseForm()
        {
            Close();
        }

        /// <summary>
        /// Imports the page's JSON into the procedure. After a successful run, a second call asks
        /// for confirmation, clears the flag and calls itself, which then takes the first-run path.
        /// </summary>
        public void ExportToGARTARO(String json)
        {
            if (!m_IsDataExported)
            {
                var import = new Import();
                FormProgress prgImport = new FormProgress("Импорт данных в ПАУ", import);

                import.RunImport(json, _manProc.manproc_id);
                // The progress dialog runs only when the import was scheduled, and its outcome is
                // judged after the dialog closes. Any other state goes straight to the result
                // checks below.
                if (import.ProcArgs.State == State.Sheduled)
                {
                    prgImport.ShowDialog();
                    prgImport.Dispose();

                    if (import.ProcArgs.State == State.Closed)
                    {
                        // A closed import with neither a target procedure nor an exception is
                        // reported as an INN mismatch with the current debtor.
                        if (import.TargetManProc == null && import.ImportException == null)
                        {
                            Alert.Warning(this,
                                          "ИНН в заявлении о банкротстве гражданина не совпадает с ИНН текущего должника. Необходимо установить текущей процедуру, в которую собираетесь импортировать данные");
                            return;
                        }
                        if (import.ImportException != null)
                        {
                            Alert.Error("Ошибка импорта в ПАУ", import.ImportException);
                            return;
                        }
                    }
                    // When closing is still awaited, the method returns without any message.
                    if (import.ProcArgs.State == State.CloseAwaiting)
                    {
                        return;
                    }
                }

                // Checked in order: failure shows the import log, then no data. Only a real
                // success marks the export done and keeps the target procedure for the closing
                // handler.
                if (!import.IsSuccessful)
                    Alert.Warning(this, import.LogWork);
                else if (import.IsNoDataToImport)
                {
                    Alert.Warning(this, "Нет данных для импорта");
                }
                else
                {
                    Alert.Info(this, "Импорт успешно завершен" + Environment.NewLine + import.LogWork);
                    m_IsDataExported = true;
                    TargetManProc = import.TargetManProc;
                }
            }
            else
            {
                if (Alert.YesNo(this, "Вы уже выполнили импорт, импортировать снова ?"))
                {
                    m_IsDataExported = false;
                    ExportToGARTARO(json);
                }
            }
        }

        /// <summary>
        /// Writes the page's JSON unchanged to a chosen .asb file, proposed as export in the
        /// documents folder. File.CreateText overwrites an existing file, and a failed write shows
        /// a warning.
        /// </summary>
        public void ExportToFile(String json)
        {
            var saveDlg = new SaveFileDialog();
            saveDlg.DefaultExt = "asb";
            saveDlg.Filter = "(*.asb)|*.asb";
            saveDlg.RestoreDirectory = true;
            saveDlg.Title = "Сохранить в файле";
            saveDlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            saveDlg.FileName = "export";

            if (saveDlg.ShowDialog(this) == DialogResult.OK)
            {
                using (var saveFile = File.CreateText(saveDlg.FileName))
                {
                    try
                    {
                        saveFile.Write(json);
                    }
                    catch (Exception)
                    {
                        Alert.Warning(this, "Ошибка сохранения данных в файл");
                    }
                }
            }
        }

        /// <summary>
        /// Returns the chosen file's text, or an empty string when the dialog is cancelled or
        /// reading raises an IOException, which is also reported.
        /// </summary>
        public string ImportFromFile()
        {
            using (var selectFileDialog = new OpenFileDialog())
            {
                selectFileDialog.Filter = "(*.asb)|*.asb";
                selectFileDialog.CheckFileExists = true;
                selectFileDialog.DefaultExt = "asb";
                selectFileDialog.RestoreDirectory = true;
                selectFileDialog.Multiselect = false;
                selectFileDialog.Title = "Загрузить из файла";

                if (selectFileDialog.ShowDialog(this) == DialogResult.OK)
                {
                    try
                    {
                        String docContentFileName = selectFileDialog.FileName;
                        return System.IO.File.ReadAllText(docContentFileName);
                    }
                    catch (IOException ex)
                    {
                        Alert.Error("При загрузке данных из файла произошла ошибка", ex);
                    }
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// The progress dialog appears only when the print job was scheduled.
        /// </summary>
        public void PrintBankruptcyPetition(string content)
        {
            var printPetition = new PrintPetition();
            printPetition.Print(content);

            if (printPetition.ProcArgs.State == State.Sheduled)
            {
                var prgPrint = new FormProgress("Печать заявления о банкротстве", printPetition);
                prgPrint.ShowDialog();
                prgPrint.Dispose();
            }
        }

        public string LoadJson()
        {
            return _json;
        }

        /// <summary>
        /// Turns the page's JSON into DataBankrot, reshapes it with ArbitrTransformer and passes
        /// it, wrapped in FillArbitr, to Arbitr with the procedure id. Invalid JSON throws from
        /// Deserialize.
        /// </summary>
        public void SendToArbitr(string json)
        {
            var serializer = new JavaScriptSerializer();
            var bankrotData = serializer.Deserialize<DataBankrot>(json);
            var transformer = new ArbitrTransformer(bankrotData);
            var data = transformer.GetTransformerArbitrData();

            var arbitrWorker = new FillArbitr(data);

            Arbitr.StatementPhysicalBankruptcy(_manProc.manproc_id, arbitrWorker);
        }

        /// <summary>
        /// Returns the manager's SRO name, INN, OGRN and address as JSON. The structured address
        /// JSON is formatted to readable text when present; otherwise the plain address field is
        /// used.
        /// </summary>
        public string GetSROInfo()
        {
            ManagerDS.ManagerRow manager = ManagerBO.GetById(_manProc.manager_id, null).Manager[0];
            var serializer = new JavaScriptSerializer();
            return serializer.Serialize(new
                                            {
                                                name = manager.memberof,
                                                inn = manager.sro_inn,
                                                ogrn = manager.sro_ogrn,
                                                address = !manager.Issro_address_jsonNull()
                                                              ? new ExtendedAddress(manager.sro_address_json).ToReadblestring()
                                                              : manager.sro_address,
                                            });
        }

        /// <summary>
        /// Returns the debtor's email, fax and phone as one JSON object.
        /// </summary>
        public string GetDebtorOtherInfo()
        {
            DeptorDS.DeptorRow debtor = DeptorBO.GetById(_manProc.deptor_id, null).Deptor[0];
            var serializer = new JavaScriptSerializer();

            return serializer.Serialize(new
                                            {
                                                email = debtor.email,
                                                fax = debtor.fax,
                                                phone = debtor.phone
                                            });

        }

        /// <summary>
        /// The court's name is taken from the contact row's lastname field and sent as
        /// registerName.
        /// </summary>
        public string GetArbitrationCourtInfo()
        {
            ContactDS.ContactRow contact = ContactBO.GetById(_manProc.contact_id, null).Contact[0];
            var serializer = new JavaScriptSerializer();

            return serializer.Serialize(new
                                            {
                                                registerName = contact.lastname
                                            });

        }

        #endregion

        #region Methods

        /// <summary>
        /// These handlers are added after the base constructor has added its own Load handler, so
        /// the base handler runs first.
        /// </summary>
        private void InitializeComponent()
        {
            Text = "Заявление о банкротстве гражданина";
            Width = 1050;
            Height = 685;
            MinimumSize = new Size(500, 500);
            Load += FormBankruptcyPetitionPhysical_Load;
            Closing += FormBankruptcyPetitionPhysical_Closing;
        }

        /// <summary>
        /// Answering Yes cancels closing so the user can save to a file first. Answering No closes,
        /// and after a successful import the result becomes OK with TargetManProc set.
        /// </summary>
        private void FormBankruptcyPetitionPhysical_Closing(object sender, CancelEventArgs e)
        {
            e.Cancel = Alert.YesNo(this, "Перед закрытием страницы рекомендуем выполнить выгрузку данных в файл");

            if (TargetManProc != null && !e.Cancel)
                DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// An invalid draft is reported and dropped before navigation, so the page starts empty
        /// rather than from unparsable text.
        /// </summary>
        void FormBankruptcyPetitionPhysical_Load(object sender, EventArgs e)
        {
            if (!String.IsNullOrEmpty(_json)
                && !DeserializeJson(_json))
            {
                Alert.Info(this, "Неверный формат файла");
                _json = string.Empty;
            }

            var uri = new Uri(PathHelper.BankruptcyPetitionPhysicalPath, UriKind.Absolute);
            _log.Debug("NavigateTo: " + uri);
            _webBrowser.Navigate(uri);
        }

        /// <summary>
        /// Only checks that the text parses as JSON. The parsed object is discarded, and any
        /// exception is logged and yields false.
        /// </summary>
        private bool DeserializeJson(String json)
        {
            try
            {
                var serializer = new JavaScriptSerializer();
                serializer.DeserializeObject(json);
                return true;
            }
            catch (Exception ex)
            {
                _log.Error(ex);
                return false;
            }
        }
        #endregion
    }
}
