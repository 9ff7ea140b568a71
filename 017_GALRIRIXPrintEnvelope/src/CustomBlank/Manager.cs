/*
 * Holds the custom blanks loaded from XML files, derives paper and envelope metrics for each, and
 * draws the selected blank's background image and field text onto an IPrinter. Blanks load lazily
 * through CheckInitBlanks into the full set, which is then assigned to the working set through the
 * Blanks setter so that Metrics stays index-aligned with Blanks. Callers select a blank by setting
 * CurrentIndex, then call DrawBackground and Draw for each page. Both read the blank at that index
 * from the array they are passed. Draw maps Data values onto fields whose upper-cased names begin
 * with known keys.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;


namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    /// <summary>
    ///  Содержит и осуществляет работу со всеми настраиваемыми бланками.<br/>
    ///  Является единой точной прорисовки всех бланков.
    /// </summary>
    public class Manager
    {
        #region Поля и свойства

        /// <summary>
        /// Бланки.
        /// </summary>
        private ICustomBlank[] customBlank;

        /// <summary>
        /// Типы оборачивания, для бланков
        /// </summary>
        private WrapType wrap;

        /// <summary>
        /// Расположение файлов с фоновыми изображениями.
        /// </summary>
        private string imgPath = string.Empty;

        /// <summary>
        /// Бланки, с которыми идет работа.
        /// </summary>
        private ICustomBlank[] blanks = new ICustomBlank[0];

        /// <summary>
        /// Размеры бланков.
        /// </summary>
        private EnvelopeMetrics[] metrics = new EnvelopeMetrics[0];

        /// <summary>
        /// Индекс текущего бланка.
        /// </summary>
        private int curIndex = -1;


        /// <summary>
        /// Стандартный путь к картинкам
        /// </summary>
        public string StdImgPath;

        /// <summary>
        /// Типы оборачивания, для бланков адреса.
        /// </summary>
        private WrapType wrapAddress;

        #endregion

        #region Синглтон

        /// <summary>
        /// Shared logger; LoadCustomBlank writes a start and an end marker through it for each
        /// load.
        /// </summary>
        protected static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Manager));

        /// <summary>
        /// Единственный экземпляр.
        /// </summary>
        private static Manager instance = null;

        /// <summary>
        /// Возвращает единственный экземпляр класса <see cref="Manager"/>.
        /// </summary>
        public static Manager Instance
        {
            // Creates the shared instance on first access and returns that same object afterwards.
            // Objects made with the public constructor are separate and do not share its blanks.
            get
            {
                if (instance == null)
                {
                    instance = new Manager();
                }
                return instance;
            }
        }

        /// <summary>
        /// Создает экземпляр класса <see cref="Manager"/>.
        /// </summary>
        public Manager()
        {
        }

        #endregion


        #region Создание и инициализация данных, их проверака

        /// <summary>
        /// Внутренний метод, загружает данные о бланках
        /// </summary>
        internal void DoInitBlanks()
        {
            // чтение файлов бланков.
            Settings set = Settings.GetInstance();
            // When LoadCustomBlank returns, it returns an array rather than null, even for a
            // missing or empty folder. After this line customBlank is non-null, so CheckInitBlanks
            // will not load again.
            this.customBlank =
                GALRIRIX.PrintEnvelope.CustomBlank.Manager.LoadCustomBlank(
                set.APathStdLbk, set.APathStdLbkImg);

            // Assigning through the property rather than the field also rebuilds the metrics for
            // the loaded set. The working set and the full set then start as the same array.
            this.Blanks = this.customBlank;
        }

        /// <summary>
        /// Чтобы удостовериться что бланки загружены
        /// </summary>
        internal void CheckInitBlanks()
        {
            // customBlank stays null only until the first load returns; an empty result still
            // counts as loaded.
            if (this.customBlank == null)
            {
                this.DoInitBlanks();
            }
        }

        /// <summary>
        /// All internal Blanks, loaded from files.
        /// </summary>
        public ICustomBlank[] InternalContainerBlanks
        {
            get
            {
                // Reading this property triggers the file load the first time it is used.
                this.CheckInitBlanks();
                return this.customBlank;
            }
        }
        #endregion

        #region Properties

        /// <summary>
        /// Бланки.
        /// </summary>
        public ICustomBlank[] Blanks
        {
            get
            {
                return this.blanks;
            }
            set
            {
                // A null assignment becomes an empty array, so the Length checks in the CurrentIs
                // properties never meet null.
                this.blanks = (value == null ? new ICustomBlank[] { } : value);
                // Metrics is rebuilt with every assignment, so metrics[i] always describes
                // blanks[i]. CurrentIndex is left as it was and may now point past the end of the
                // new array.
                this.metrics = this.CreatePaperSizes(this.blanks);
            }
        }

        /// <summary>
        /// Текущий бланк.
        /// </summary>
        public int CurrentIndex
        {
            get
            {
                // -1 means no blank is selected, which is also the starting value.
                return this.curIndex;
            }
            set
            {
                // Any value is accepted. CurrentName and the CurrentIs properties screen the
                // index, while CurrentBlank, Draw and DrawBackground index with it directly.
                this.curIndex = value;
            }
        }

        /// <summary>
        /// Название текущео бланка
        /// </summary>
        public string CurrentName
        {
            get
            {
                // Gives an empty string when the index is -1 or not below the blank count.
                if ((this.blanks.Length > this.CurrentIndex) && this.CurrentIndex != -1)
                {
                    return this.blanks[this.CurrentIndex].Name;
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// Текущий бланк 119(если его можно так назвать).
        /// </summary>
        public bool CurrentIsForm119
        {
            get
            {
                // True only for an index inside the array whose blank has exactly two pages.
                return (this.blanks.Length > 0) &&
                       (this.curIndex >= 0) &&
                       (this.curIndex < this.blanks.Length) &&
                       (this.blanks[this.curIndex].Pages.Count == 2);
            }
        }

        /// <summary>
        /// ICustomBlank Текущий бланк 
        /// </summary>
        public ICustomBlank CurrentBlank
        {
            get
            {
                // No range check, so reading this with CurrentIndex at -1 or past the end throws
                // IndexOutOfRangeException.
                return this.blanks[this.curIndex];
            }
        }

        /// <summary>
        /// Текущий письма
        /// </summary>
        public bool CurrentIsLetter
        {
            get
            {
                // True only for an index inside the array whose blank is of the Letter type.
                return (this.blanks.Length > 0) &&
                       (this.curIndex >= 0) &&
                       (this.curIndex < this.blanks.Length) &&
                       (this.blanks[this.curIndex].TypeBlank == ETypeBlank.Letter);
            }
        }

        /// <summary>
        /// Текущий  напоминания
        /// </summary>
        public bool CurrentIsNotify
        {
            get
            {
                // True only for an index inside the array whose blank is of the Notify type.
                return (this.blanks.Length > 0) &&
                       (this.curIndex >= 0) &&
                       (this.curIndex < this.blanks.Length) &&
                       (this.blanks[this.curIndex].TypeBlank == ETypeBlank.Notify);
            }
        }

        /// <summary>
        /// Размеры бланков.
        /// </summary>
        public EnvelopeMetrics[] Metrics
        {
            get
            {
                return this.metrics;
            }
        }

        /// <summary>
        /// Директория с рисунками.
        /// </summary>
        public string ImgPath
        {
            get
            {
                // A non-null StdImgPath overrides the stored value. The setter only changes the
                // fallback, so setting ImgPath has no visible effect while StdImgPath is set.
                if (this.StdImgPath != null)
                {
                    return this.StdImgPath;
                }
                return this.imgPath;
            }
            set
            {
                this.imgPath = value;
            }
        }

        /// <summary>
        /// Тип оборачивания.
        /// </summary>
        public WrapType WrapType
        {
            get
            {
                return this.wrap;
            }
            set
            {
                this.wrap = value;
            }
        }

        /// <summary>
        /// Тип оборачивания для бланков адреса
        /// </summary>
        public WrapType WrapTypeAddress
        {
            get
            {
                return this.wrapAddress;
            }
            set
            {
                this.wrapAddress = value;
            }
        }

        #endregion


        /// <summary>
        /// Создает массив размеров бланков.
        /// </summary>
        /// <param name="blanks">Массив бланков.</param>
        /// <returns>Массив размеров бланков.</returns>
        private EnvelopeMetrics[] CreatePaperSizes(ICustomBlank[] blanks)
        {
            // One metric per blank, in the same order as the blanks.
            EnvelopeMetrics[] resp = new EnvelopeMetrics[blanks.Length];
            for (int i = 0; i < resp.Length; i++)
            {
                ICustomBlank blank = blanks[i];
                // Blank sizes are in millimetres.
                int width = blank.Width;
                int height = blank.Height;
                // PaperSize takes hundredths of an inch: mm / 25.4 * 100, truncated. For example,
                // a 229 mm height gives (int)901.57 = 901. The blank's height is passed as the
                // paper width and its width as the paper height.
                PaperSize ps = new PaperSize(blank.Name, (int)((height / 25.4) * 100), (int)((width / 25.4) * 100));
                // Looks for a standard envelope metric that can hold the blank.
                EnvelopeMetrics metr = this.FindEnvelopeMetrics(height, width);
                EnvelopeMetrics curMetr;
                if (metr != null)
                {
                    // The matched metric supplies the layout. H and L are replaced by the blank's
                    // own size on the clone, and envelope is taken from the matched entry.
                    curMetr = (EnvelopeMetrics)metr.Clone();
                    curMetr.H = height;
                    curMetr.L = width;
                    curMetr.envelope = metr.envelope; // конверт будет стандартный
                }
                else
                {
                    // No standard metric fits, so the layout comes from fixed values set up around
                    // the blank's own height and width.
                    curMetr = new EnvelopeMetrics();
                    curMetr.InitH(height, (float)75, (float)58.5, (float)52, (float)8, (float)6.5, (float)3, (float)19.5, (float)32.5, (float)1.5);
                    curMetr.InitL(width, (float)147, (float)5, (float)66, (float)70, (float)66, (float)5, (float)35, (float)30, (float)1.5);
                    curMetr.InitPositionFonts((float)8.25, 6, (float)11);
                    curMetr.SizeFontGALRIRIXText = (float)4.2d;
                    // Picks A4 when the computed paper size fits within A4 in both dimensions,
                    // otherwise A3.
                    curMetr.PaperSizeA = ps.Height <= PrintEnvelopeManager.PaperSizeA4.Height && ps.Width <= PrintEnvelopeManager.PaperSizeA4.Width ? PrintEnvelopeManager.PaperSizeA4 : PrintEnvelopeManager.PaperSizeA3;
                }
                // Both branches end with the blank's own paper size, so the page size always
                // follows the blank.
                curMetr.PaperSize = ps;
                resp[i] = curMetr;
            }
            return resp;
        }

        /// <summary>
        /// Returns the first metric, in EnvelopesMetrics order, whose H and L are at least the
        /// given height and width. With 110x220 listed before 162x229, a 114x162 blank fails the
        /// first check (114 &gt; 110) and gets the second. Returns null when no metric fits.
        /// </summary>
        private EnvelopeMetrics FindEnvelopeMetrics(int h, int w)
        {
            foreach (EnvelopeMetrics metr in PrintEnvelopeManager.EnvelopesMetrics)
            {
                if (h <= metr.H && w <= metr.L)
                {
                    return metr;
                }
            }
            return null;
        }


        /// <summary>
        /// Нарисовать бланк-фон на графике.
        /// </summary>
        /// <param name="g">Объект для рисования.</param>
        /// <param name="pageNum">Номер страницы.</param>
        /// <param name="blanks">Бланки из которых выбирается текущий.</param>
        public void DrawBackground(IPrinter g, int pageNum, ICustomBlank[] blanks)
        {
            // The background is drawn only when frames are enabled in settings or the target is
            // not a real printer.
            if (Settings.GetInstance().ADrawFrames || !g.IsRealPrinter)
            {
                // The blank comes from the passed array at CurrentIndex, not from Blanks, so the
                // caller must keep the index valid for that array.
                ICustomBlank customBlank = blanks[this.curIndex];
                // pageNum is 1-based. A page number past the blank's last page draws nothing.
                int pageIndex = pageNum - 1;
                if (pageIndex > customBlank.Pages.Count - 1)
                {
                    return;
                }
                IPageSpecification page = customBlank.Pages[pageIndex] as IPageSpecification;
                // Combines with the imgPath field rather than the ImgPath property, so StdImgPath
                // is not applied here. Loading already prefixed the image folder, and Path.Combine
                // returns the stored path unchanged when that path is absolute.
                string path = Path.Combine(this.imgPath, page.BackgroundImagePath);
                // A missing image file is skipped without error.
                if (File.Exists(path))
                {
                    // The Image is disposed right after drawing, which releases the file that
                    // Image.FromFile holds open.
                    using (Image image = Image.FromFile(path))
                    {
                        // The image is drawn from the origin with the blank's full width and
                        // height.
                        g.DrawImage(image, 0f, 0f, customBlank.Width, customBlank.Height, !Settings.GetInstance().ADrawFrames);
                    }
                }
            }
        }

        /// <summary>
        /// Нарисовать текстовую информацию на графике.
        /// </summary>
        /// <param name="g">Объект для рисования.</param>
        /// <param name="pageNum">Номер страницы.</param>
        /// <param name="data">Данные.</param>
        /// <param name="real">Реальный принтер ?.</param>
        /// <param name="blanks">Бланки из которых выбирается текущий.</param>
        public void Draw(IPrinter g, int pageNum, Data data, bool real, ICustomBlank[] blanks)
        {
            // Same selection and page rules as DrawBackground: the passed array at CurrentIndex,
            // and a 1-based page number that returns quietly past the last page.
            ICustomBlank customBlank = blanks[this.curIndex];
            int pageIndex = pageNum - 1;
            if (pageIndex > customBlank.Pages.Count - 1)
            {
                return;
            }
            IPageSpecification page = customBlank.Pages[pageIndex] as IPageSpecification;
            // Read once per call. Address lines use WrapTypeAddress; every other field uses
            // WrapType.
            WrapType wrap = this.WrapType;
            WrapType wrapa = this.WrapTypeAddress;
            // Fields are keyed by upper-cased name, so the prefix matching below ignores case.
            // Duplicate names make PrepareHash throw before anything is drawn.
            Hashtable hash = FieldSpecificationUtil.PrepareHash(page.Fields);

            // Only Letter and Notify blanks get text. Any other TypeBlank leaves the page with at
            // most its background.
            if (customBlank.TypeBlank == ETypeBlank.Letter)
            {
                // Each key is a field-name prefix mapped to a Data value, its wrap type, and
                // whether its characters are spread over the line. Only the index field sets
                // stretch. The two phone keys are not upper-cased here, but the matching loop
                // upper-cases every key before comparing.
                IDictionary infoT = new Dictionary<string, InfoField> {
            { "Строки «Кому»".ToUpper(), new InfoField(data.ToName, wrap, false) },
            { "Строки «Куда»".ToUpper(), new InfoField(data.ToAddr, wrapa, false) },
            { "Индекс места назначения".ToUpper(), new InfoField(data.ToIndex, wrap, true) },
            { "Телефон получателя", new InfoField(data.ToPhoneToPrint, wrap, false) },
            { "Строки «От кого»".ToUpper(), new InfoField(data.FromName, wrap, false) },
            { "Строки «Откуда»".ToUpper(), new InfoField(data.FromAddr, wrapa, false) },
            { "Индекс места отправления".ToUpper(), new InfoField(data.FromIndex, wrap, true) },
            { "Телефон отправителя", new InfoField(data.FromPhoneToPrint, wrap, false) },
            { "Отметки отправителя".ToUpper(), new InfoField(data.NoteToPrint, wrap, false) },
            { "Исходящий номер".ToUpper(), new InfoField(data.Number, wrap, false) },
            { "Почтампт".ToUpper(), new InfoField(data.PostOfficeNameToPrint, wrap, false) },
            { "Вес".ToUpper(), new InfoField(data.WeightToPrint, wrap, false) },
            { "Плата за пересылку".ToUpper(), new InfoField(data.FeeForShippingToPrint, wrap, false) },
            { "Особые отметки".ToUpper(), new InfoField(data.SpecialNote, wrap, false) },
            { "Сумма объявленной ценности".ToUpper(), new InfoField(data.PriceToPrint, wrap, false) },
            { "Сумма наложенного платежа".ToUpper(), new InfoField(data.AmountOfCODToPrint, wrap, false) },
            { "Номера документов".ToUpper(), new InfoField(data.DocNumbers, wrap, false) },
            { "Расчетный счет отправителя".ToUpper(), new InfoField(data.SenderRS, wrap, false) },
            { "Название банка отправителя".ToUpper(), new InfoField(data.SenderNameBank, wrap, false) },
            { "БИК отправителя".ToUpper(), new InfoField(data.SenderBIK, wrap, false) },
            { "К/с отправителя".ToUpper(), new InfoField(data.SenderKS, wrap, false) },
            { "Название РКЦ отправителя".ToUpper(), new InfoField(data.SenderNameRKC, wrap, false) },
            { "Расчетный счет получателя".ToUpper(), new InfoField(data.RecipientRS, wrap, false) },
            { "Название банка получателя".ToUpper(), new InfoField(data.RecipientNameBank, wrap, false) },
            { "БИК получателя".ToUpper(), new InfoField(data.RecipientBIK, wrap, false) },
            { "К/с получателя".ToUpper(), new InfoField(data.RecipientKS, wrap, false) },
            { "Название РКЦ получателя".ToUpper(), new InfoField(data.RecipientNameRKC, wrap, false) },
            { "Серия паспорта отправителя".ToUpper(), new InfoField(data.SenderPassportSeries, wrap, false) },
            { "Номер паспорта отправителя".ToUpper(), new InfoField(data.SenderPassportNumber, wrap, false) },
            { "Дата выдачи паспорта отправителя".ToUpper(), new InfoField(data.SenderPassportDateOfIssues, wrap, false) },
            { "Где выдан паспорт отправителя".ToUpper(), new InfoField(data.SenderPassportWhoIssued, wrap, false) },
            { "Серия паспорта получателя".ToUpper(), new InfoField(data.RecipientPassportSeries, wrap, false) },
            { "Номер паспорта получателя".ToUpper(), new InfoField(data.RecipientPassportNumber, wrap, false) },
            { "Дата выдачи паспорта получателя".ToUpper(), new InfoField(data.RecipientPassportDateOfIssues, wrap, false) },
            { "Где выдан паспорт получателя".ToUpper(), new InfoField(data.RecipientPassportWhoIssued, wrap, false) },
            { "ИНН отправителя".ToUpper(), new InfoField(data.SenderINN, wrap, false) },
            { "ИНН получателя".ToUpper(), new InfoField(data.RecipientINN, wrap, false)},
            { "ОГРН отправителя".ToUpper(), new InfoField(data.SenderOGRN, wrap, false) },
            { "ОГРН получателя".ToUpper(), new InfoField(data.RecipientOGRN, wrap, false)} 
            };
                // Hashtable key order is unspecified, so fields are visited in no fixed order.
                foreach (string fname in hash.Keys)
                {
                    // Machine-readable index fields are drawn as large digits of the destination
                    // index instead of through the text map.
                    if (fname.StartsWith("Индекс для машинной обработки".ToUpper()))
                    {
                        this.DrawXmlIndex(hash[fname] as IFieldSpecification, data.ToIndex, g, real);
                    }

                    else
                    {
                        // Every key that is a prefix of the field name draws its value into that
                        // field. Several page fields can therefore take one key's value by adding
                        // a suffix to the key.
                        foreach (string nam in infoT.Keys)
                        {
                            if (fname.StartsWith(nam.ToUpper()))
                            {
                                InfoField fild = infoT[nam] as InfoField;
                                // Null values are skipped; empty strings still go on to
                                // DrawTextField.
                                if (fild.Value != null)
                                {
                                    // DrawTextField also skips fields that are disabled.
                                    this.DrawTextField(hash, fname, fild.Value, g, real, fild.WrapType, fild.Stretch);
                                }
                            }
                        }
                    }
                }
            }
            else if (customBlank.TypeBlank == ETypeBlank.Notify)
            {
                // For notifications the roles are swapped. The destination lines get the sender's
                // name, the notification address and NotifyIndexFrom. The origin lines get the
                // recipient's name, the recipient's address plus NotePostfixForAddress, and
                // ToIndex. Weight, fees, special notes, declared value and COD are not mapped, and
                // the postal identifier is added with stretch on.
                IDictionary infoT = new Dictionary<string, InfoField> {
                 { "Строки «Кому»".ToUpper(), new InfoField(data.FromName, wrap, false) },
            { "Строки «Куда»".ToUpper(), new InfoField(data.NotifyAddrFrom, wrapa, false) },
            { "Индекс места назначения".ToUpper(), new InfoField(data.NotifyIndexFrom, wrap, true) },
            { "Телефон отправителя", new InfoField(data.FromPhoneToPrint, wrap, false) },
            { "Телефон получателя", new InfoField(data.ToPhoneToPrint, wrap, false) },
            { "Строки «От кого»".ToUpper(), new InfoField(data.ToName, wrap, false) },
            { "Строки «Откуда»".ToUpper(), new InfoField(data.ToAddr + data.NotePostfixForAddress, wrapa, false) },
            { "Индекс места отправления".ToUpper(), new InfoField(data.ToIndex, wrap, true) },
            { "Отметки отправителя".ToUpper(), new InfoField(data.NoteToPrint, wrap, false) },
            { "Исходящий номер".ToUpper(), new InfoField(data.Number, wrap, false) },
            { "Почтампт".ToUpper(), new InfoField(data.PostOfficeNameToPrint, wrap, false) },
            { "Номер идентификатора".ToUpper(), new InfoField(data.PostalNumber, wrap, true) },
            { "Номера документов".ToUpper(), new InfoField(data.DocNumbers, wrap, false) },
            { "Расчетный счет отправителя".ToUpper(), new InfoField(data.SenderRS, wrap, false) },
            { "Название банка отправителя".ToUpper(), new InfoField(data.SenderNameBank, wrap, false) },
            { "БИК отправителя".ToUpper(), new InfoField(data.SenderBIK, wrap, false) },
            { "К/с отправителя".ToUpper(), new InfoField(data.SenderKS, wrap, false) },
            { "Название РКЦ отправителя".ToUpper(), new InfoField(data.SenderNameRKC, wrap, false) },
            { "Расчетный счет получателя".ToUpper(), new InfoField(data.RecipientRS, wrap, false) },
            { "Название банка получателя".ToUpper(), new InfoField(data.RecipientNameBank, wrap, false) },
            { "БИК получателя".ToUpper(), new InfoField(data.RecipientBIK, wrap, false) },
            { "К/с получателя".ToUpper(), new InfoField(data.RecipientKS, wrap, false) },
            { "Название РКЦ получателя".ToUpper(), new InfoField(data.RecipientNameRKC, wrap, false) },
            { "Серия паспорта отправителя".ToUpper(), new InfoField(data.SenderPassportSeries, wrap, false) },
            { "Номер паспорта отправителя".ToUpper(), new InfoField(data.SenderPassportNumber, wrap, false) },
            { "Дата выдачи паспорта отправителя".ToUpper(), new InfoField(data.SenderPassportDateOfIssues, wrap, false) },
            { "Где выдан паспорт отправителя".ToUpper(), new InfoField(data.SenderPassportWhoIssued, wrap, false) },
            { "Серия паспорта получателя".ToUpper(), new InfoField(data.RecipientPassportSeries, wrap, false) },
            { "Номер паспорта получателя".ToUpper(), new InfoField(data.RecipientPassportNumber, wrap, false) },
            { "Дата выдачи паспорта получателя".ToUpper(), new InfoField(data.RecipientPassportDateOfIssues, wrap, false) },
            { "Где выдан паспорт получателя".ToUpper(), new InfoField(data.RecipientPassportWhoIssued, wrap, false) },
            { "ИНН отправителя".ToUpper(), new InfoField(data.SenderINN, wrap, false) },
            { "ИНН получателя".ToUpper(), new InfoField(data.RecipientINN, wrap, false)},
            { "ОГРН отправителя".ToUpper(), new InfoField(data.SenderOGRN, wrap, false) },
            { "ОГРН получателя".ToUpper(), new InfoField(data.RecipientOGRN, wrap, false)} 
            };
                // Same unordered walk over the page's fields as for letters.
                foreach (string fname in hash.Keys)
                {
                    // The two machine index prefixes are checked before the text map, so such
                    // fields are never drawn as text. The sender one uses FromIndex and the
                    // destination one uses ToIndex.
                    if (fname.StartsWith("Индекс отправителя для машинной обработки".ToUpper()))
                    {
                        this.DrawXmlIndex(hash[fname] as IFieldSpecification, data.FromIndex, g, real);
                    }
                    else if (fname.StartsWith("Индекс назначения для машинной обработки".ToUpper()))
                    {
                        this.DrawXmlIndex(hash[fname] as IFieldSpecification, data.ToIndex, g, real);
                    }

                    else
                    {
                        // Prefix matching and null skipping work as in the letter branch.
                        foreach (string nam in infoT.Keys)
                        {
                            if (fname.StartsWith(nam.ToUpper()))
                            {
                                InfoField fild = infoT[nam] as InfoField;
                                if (fild.Value != null)
                                {
                                    this.DrawTextField(hash, fname, fild.Value, g, real, fild.WrapType, fild.Stretch);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Драйвер для рисования
        /// </summary>
        /// <param name="hash">hash</param>
        /// <param name="fname">fname</param>
        /// <param name="text">text</param>
        /// <param name="g">Объект для рисования.</param>
        /// <param name="real">Реальный принтер ?.</param>
        private void DrawTextField(Hashtable hash, string fname, string text, IPrinter g, bool real, WrapType wrap, bool stretch)
        {
            // The trace message goes to the printer for every call, including fields that are then
            // not drawn.
            g.Echo(string.Format("DrawField. Key: {0} Value: {1}", fname, text));
            // Null when no field has this name.
            IFieldSpecification field = hash[fname.ToUpper()] as IFieldSpecification;
            // Disabled fields and unknown names are skipped.
            if (field != null && field.Enabled)
            {
                this.DrawText(field, text, g, real, wrap, stretch);
            }
        }


        /// <summary>
        /// Рисует текст.
        /// </summary>
        /// <param name="field">Описание поля.</param>
        /// <param name="text">Текст.</param>
        /// <param name="g">Объект для рисования.</param>
        /// <param name="real">Реальный принтер ?.</param>
        private void DrawText(IFieldSpecification field, string text, IPrinter g, bool real, WrapType wrap, bool stretch)
        {
            // NoWrap keeps each line on one row; splitting into lines is done by TextWrapper.
            using (StringFormat format = new StringFormat(StringFormatFlags.NoWrap))
            {
                format.LineAlignment = StringAlignment.Near;
                // TextWrapper splits the text over the field's line locations and chooses the
                // font. Its Lines are indexed by line location.
                using (TextWrapper wrapper = new TextWrapper(text, 0.1f, field, g))
                {
                    // Splits the text according to the wrap type chosen for this field in Draw.
                    wrapper.Wrap(wrap);
                    // Extra lines are visited first, then normal lines.
                    ArrayList lines = new ArrayList(field.ExtraLocation.Lines);
                    lines.AddRange(field.NormalLocation.Lines);
                    foreach (ITextLineLocation line in lines)
                    {
                        if (line.Enabled)
                        {
                            // numLine labels the frame. Normal lines get positive 1-based numbers
                            // and extra lines negative ones, so the first extra line is -1. A line
                            // in neither list gets 0. A line in both lists gets the extra label,
                            // because that check runs second.
                            int numLine = 0;
                            if (field.NormalLocation.Lines.IndexOf(line) != -1)
                            {
                                numLine = field.NormalLocation.Lines.IndexOf(line) + 1;
                            }
                            if (field.ExtraLocation.Lines.IndexOf(line) != -1)
                            {
                                numLine = -(field.ExtraLocation.Lines.IndexOf(line) + 1);
                            }
                            // The frame is drawn even when the wrapper gave this line no text.
                            this.DrawLine(field, line, g, real, numLine);
                            // Lines left without text after wrapping draw only their frame.
                            if (wrapper.Lines[line] != null)
                            {
                                // Text moves down by the gap between the field's maximum font
                                // height and the chosen font size. With a maximum of 5 and a font
                                // of 4 it drops by 1, so smaller text sits at the bottom of the
                                // line box.
                                PointF point = new PointF(line.X, line.Y + (field.MaxFontHeight - wrapper.Font.Size));
                                // Stretched fields spread their characters across line.Length;
                                // other fields draw as one string starting at X.
                                if (stretch)
                                    DrawString(g, wrapper.Lines[line].ToString(), wrapper.Font, Brushes.Black, point.X, point.Y, line.Length, format);
                                else
                                    g.DrawString(wrapper.Lines[line].ToString(), wrapper.Font, Brushes.Black, point.X, point.Y, format);
                            }
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Нарисовать границу для строки.
        /// </summary>
        /// <param name="field">Описание поля.</param>
        /// <param name="line">Строка.</param>
        /// <param name="g">Объект для рисования.</param>
        /// <param name="real">Реальный принтер ?.</param>
        private void DrawLine(IFieldSpecification field, ITextLineLocation line, IPrinter g, bool real, int numLine)
        {
            // Frames and line numbers appear only when the output is not going to a real printer.
            if (!real)
            {
                using (StringFormat format = new StringFormat())
                {
                    // Far alignment makes the label end at line.X, so the number sits just left of
                    // the line's frame.
                    format.Alignment = StringAlignment.Far;
                    using (Font font = new Font(field.FontName, field.MaxFontHeight, GraphicsUnit.Millimeter))
                    {
                        using (Brush brush = new SolidBrush(field.Color))
                        {
                            // The label uses the field's colour and maximum font height in
                            // millimetres.
                            g.DrawString(numLine.ToString(), font, brush, line.X, line.Y, format);
                        }
                    }
                }
                using (Pen pen = new Pen(field.Color, .2f))
                {
                    // A 0.2-wide outline of the line box, line.Length wide and MaxFontHeight tall.
                    g.DrawRectangle(pen, line.X, line.Y, line.Length, field.MaxFontHeight);
                }
            }
        }

        /// <summary>
        /// Нарисовать xml-индекс.
        /// </summary>
        /// <param name="field">Описание поля.</param>
        /// <param name="postIndex">Почтовый индекс.</param>
        /// <param name="g">Объект для рисования.</param>
        /// <param name="real">Реальный принтер ?.</param>
        private void DrawXmlIndex(IFieldSpecification field, string postIndex, IPrinter g, bool real)
        {
            // Disabled index fields draw nothing, not even a frame.
            if (field.Enabled)
            {
                // Only the first normal line location is used. The field must have at least one
                // normal line.
                PrintEnvelopeManager.DrawBigDigits(g, (field.NormalLocation.Lines[0] as ITextLineLocation).X,
                    (field.NormalLocation.Lines[0] as ITextLineLocation).Y, postIndex);

                // The frame of the index line is always labelled 1.
                this.DrawLine(field, field.NormalLocation.Lines[0] as ITextLineLocation, g, real, 1);
            }
        }

        /// <summary>
        /// Метод , домножает пробелы , что бы строка была по всей длине
        /// </summary>
        /// <param name="g"></param>
        /// <param name="text"></param>
        /// <param name="f"></param>
        /// <param name="brush"></param>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="length"></param>
        /// <param name="sf"></param>
        private void DrawString(IPrinter g, string text, Font f, Brush brush, float x, float y, float length, StringFormat sf)
        {
            // Sums the widths of the characters measured one at a time. Empty text sums to zero
            // and draws nothing.
            float curWidth = 0;
            for (int i = 0; i < text.Length; i++)
                curWidth += g.MeasureString(text.Substring(i, 1), f).Width;
            // The spare width is shared evenly among the gaps between characters. For length 50
            // and five characters totalling 30, (50 - 30) / 4 = 5 per gap, so the last character
            // ends at 50. Text wider than the line gives a negative gap and packs the characters
            // closer together.
            float space = (length - curWidth) / (text.Length - 1);
            float curPosX = 0;
            // Each character is drawn on its own at its running position.
            for (int i = 0; i < text.Length; i++)
            {
                g.DrawString(text.Substring(i, 1), f, brush, x + curPosX, y, sf);
                // The position advances by the character's own measured width plus the shared gap.
                curPosX += g.MeasureString(text.Substring(i, 1), f).Width + space;
            }
        }

        /// <summary>
        /// Загрузка всех бланков 
        /// </summary>
        /// <param name="lbkPath"></param>
        /// <param name="imgPath"></param>
        /// <returns></returns>
        private static ICustomBlank[] LoadCustomBlankInPath(string lbkPath, string imgPath)
        {
            // Only *.xml files directly inside the folder are loaded. Sorting by name fixes the
            // order of Blanks and so what each CurrentIndex value selects.
            string[] files = Directory.GetFiles(lbkPath, "*.xml");
            // сортировка файлов.
            Array.Sort(files);

            ArrayList blanks = new ArrayList();
            foreach (string file in files)
            {
                // A file removed after the listing is skipped.
                if (File.Exists(file))
                {
                    // A file that fails to parse stops the whole load with that exception.
                    ICustomBlank blank = FileUtils.LoadFromXmlFile(file);
                    // The display name is the file name without extension, minus its first four
                    // characters, with underscores turned into spaces. For example,
                    // 001_Big_Letter.xml becomes Big Letter. A name shorter than four characters
                    // throws.
                    blank.Name = (Path.GetFileNameWithoutExtension(file)).Substring(4).Replace("_", " ");
                    foreach (IPageSpecification pageSp in blank.Pages)
                    {
                        // Each page's image path is prefixed with imgPath once, here at load time.
                        pageSp.BackgroundImagePath = Path.Combine(imgPath, pageSp.BackgroundImagePath);
                    }
                    blanks.Add(blank);
                }
            }

            // Empty when the folder has no XML files.
            return (ICustomBlank[])blanks.ToArray(typeof(ICustomBlank));
        }

        /// <summary>
        /// Загружает настраиваемые бланкив с заданного директорити
        /// </summary>
        /// <param name="lbkPath"></param>
        /// <param name="imgPath"></param>
        /// <returns></returns>
        public static ICustomBlank[] LoadCustomBlank(string lbkPath, string imgPath)
        {
            // The start and end markers are written at error level. The finally block writes the
            // end marker even when loading throws.
            log.ErrorFormat("load blanks from \"{0}\" <", lbkPath);
            try
            {

                // An empty or nonexistent folder gives an empty array, never null. A null path
                // also gives an empty array, since Directory.Exists returns false for null.
                if (lbkPath == "" || !Directory.Exists(lbkPath))
                {
                    return new ICustomBlank[] { };
                }
                // Exceptions from reading the folder or the files pass through to the caller after
                // the end marker is logged.
                return LoadCustomBlankInPath(lbkPath, imgPath);
            }
            finally
            {
                log.ErrorFormat("load blanks from \"{0}\" >", lbkPath);
            }
        }

        /// <summary>
        /// Объеденяет настраиваемые бланки при помощи любого метода
        /// </summary>
        /// <param name="firstBlanks"></param>
        /// <param name="secondBlanks"></param>
        /// <returns></returns>
        public static ICustomBlank[] MergeCustomBlank(ICustomBlank[] firstBlanks, ICustomBlank[] secondBlanks)
        {
            // If either array is null the other one is returned as is, not copied; if both are
            // null the result is null.
            if (firstBlanks == null)
                return secondBlanks;

            if (secondBlanks == null)
                return firstBlanks;

            // The result holds the first array's blanks followed by the second's, each in its own
            // order. Duplicates are kept.
            ICustomBlank[] customBlanks = new ICustomBlank[firstBlanks.Length + secondBlanks.Length];
            int counter = 0;

            // counter carries on from the first loop into the second, so the second array starts
            // right after the first.
            foreach (ICustomBlank blank in firstBlanks)
            {
                customBlanks[counter] = blank;
                ++counter;
            }

            foreach (ICustomBlank blank in secondBlanks)
            {
                customBlanks[counter] = blank;
                ++counter;
            }

            // A new array whenever both inputs are non-null.
            return customBlanks;
        }



        /// <summary>
        /// Инфо полей
        /// </summary>
        public class InfoField
        {
            /// <summary>
            /// Set only through the constructor; the private setters keep an InfoField unchanged
            /// afterwards.
            /// </summary>
            private string value;
            private WrapType wrapType;
            private bool stretch;

            /// <summary>
            /// Получает или устанавливает Value
            /// </summary>
            public string Value
            {
                // The Data value to draw. Draw skips the field when it is null.
                get { return value; }
                private set
                {
                    this.value = value;

                }
            }
            /// <summary>
            /// Получает или устанавливает WrapType
            /// </summary>
            public WrapType WrapType
            {
                get { return wrapType; }
                private set
                {
                    this.wrapType = value;

                }
            }
            /// <summary>
            /// Получает или устанавливает stretch
            /// </summary>
            public bool Stretch
            {
                get { return stretch; }
                private set
                {
                    this.stretch = value;

                }
            }

            /// <summary>
            /// Create informer
            /// </summary>
            /// <param name="value"></param>
            /// <param name="wtype"></param>
            /// <param name="stretch"></param>
            public InfoField(string value, WrapType wtype, bool stretch)
            {
                // Stretch true makes DrawText spread characters over the whole line instead of
                // drawing one string.
                Value = value;
                WrapType = wtype;
                Stretch = stretch;
            }
        }
        
    }
}
