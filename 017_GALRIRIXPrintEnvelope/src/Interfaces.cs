#region

using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Xml.Serialization;
using ICSharpCode.SharpZipLib.Zip;
using GALRIRIX.PrintEnvelope.CustomBlank;

#endregion

namespace GALRIRIX.PrintEnvelope
{
    #region Интерфейсы

    public interface IAddressContact
    {
        string Address { get; set; }

        string Index { get; set; }

        string Type { get; set; }
    }

    /// <summary>
    /// A layout. The converter expects a notice to have at least two pages: recipient first, sender
    /// second.
    /// </summary>
    public interface ICustomBlank
    {
        event EventHandler OnChange;

        /// <summary>
        /// Имя бланка из списка стандатных бланков ICustomBlank.E<EnvelopeSize>
        /// </summary>
        string Name { get; set;}

        /// <summary>
        /// Ширина
        /// </summary>
        int Width { get; set; }

        /// <summary>
        /// Высота
        /// </summary>
        int Height { get; set; }

        /// <summary>
        /// Страницы бланка
        /// </summary>
        IList Pages { get; }

        /// <summary>
        /// Уведомление или Конверт
        /// </summary>
        ETypeBlank TypeBlank { get; set; }

        IPageSpecification AddPage(IPageSpecification page);

        void RemovePage(IPageSpecification page);
    }

    /// <summary>
    /// Интерфейс для конфигурирования диалогового 
    /// окна SizeTemplate
    /// </summary>
    public interface ILetterFields
    {
        double Weight { get; set; }
        double Price { get; set; }
        double FeeForShipping { get; set; }
        double AmountOfCOD { get; set; }
        string SpecialNote { get; set; }
    }

    /// <summary>
    /// Интерфейс для конфигурирования диалогового 
    /// окна SizeTemplate
    /// </summary>
    public interface IPostLetterFields : ILetterFields
    {
        string PostalNumber { get; set; }
    }

    /// <summary>
    /// Простой выводитель на экран/принтер
    /// </summary>
    public interface IPrinterOutput
    {
        void TranslateTransform(float dx, float dy);
        void ScaleTransform(float sx, float sy);
        void RotateTransform(float angle);
        void RotateTransformNotAppend(float angle);
        void ResetTransform();

        object SaveGraphicState();
        void RestoreGraphicState(object state);

        void DrawLine(Pen pen, float x1, float y1, float x2, float y2);
        void DrawLine(Pen pen, PointF pt1, PointF pt2);

        void DrawString(string s, Font font, Brush brush,
                        float x, float y, StringFormat format);
        void DrawString(string s, Font font, Brush brush,
                        RectangleF layoutRectangle, StringFormat format);

        void DrawRectangle(Pen pen, float x, float y, float width, float height);

        void FillEllipse(Brush pen, float x, float y, float width, float height);

        void FillRectangle(Brush pen, float x, float y, float width, float height);

        /// <summary>
        /// Clarified is passed through to the implementation; its meaning is not fixed by this
        /// interface.
        /// </summary>
        void DrawImage(Image image, float x, float y, float width, float Height, bool Clarified);
        void DrawPolygon(Pen pen, PointF[] points);

        Point RenderingOrigin { set; }
        Region Clip { get; set; }

        void ResetClip();

        void Echo(string txt);
    }

    /// <summary>
    /// Параметры принтера
    /// </summary>
    public interface IPrinterParams
    {
        bool IsRealPrinter { get; }
        IEnumerable PaperSizes { get; }

        PaperSize PaperSize { get; }

        RectangleF PrintableArea { get; }

        SizeF MeasureString(string text, Font font);
        float GetHeight(Font font);
    }

    /// <summary>
    /// Для представления в контроле шаблонного конверта.
    /// </summary>
    public interface IStandartBlanksSpecification
    {
        /// <summary>
        /// Индекс первого набора заданных шаблонов
        /// </summary>
        int FirstCustomBlankIndex { get; }

        /// <summary>
        /// Набор стандартных спецификаций для разных шаблонов Уведомлений и конвертов
        /// </summary>
        IList StandardBlankSpecs { get; }

        /// <summary>
        /// Набор стандартных спецификаций для шаблонов конвертов
        /// </summary>
        IList StandardEnvelopeBlankSpecs { get; }

        /// <summary>
        /// Набор стандартных спецификаций для шаблонов уведомлений
        /// </summary>
        IList StandardNotifyBlankSpecs { get; }

        /// <summary>
        /// Устанавливает определенный шаблон по имени  с переключением
        /// его и спецификации на страницах и полях
        /// </summary>
        bool SetCurrentEnvelopeByName(string name);

        /// <summary>
        /// Устанавливает определенный шаблон уведомления с переключением
        /// его и спецификации на страницах и полях
        /// </summary>
        bool SetCurrentNotifyByName(string name);

        /// <summary>
        /// Определяет существует ли конверт с таким именем
        /// </summary>
        bool ValidEnvelopeName(string name);

        /// <summary>
        /// Определяет существует ли уведомление с таким именем
        /// </summary>
        bool ValidNotifyName(string name);
    }

    /// <summary>
    /// Интерфейс для конфигурирования диалогового 
    /// окна SizeTemplate
    /// </summary>
    public interface IUCSize
    {
        string Title { set; }

        string TitleX { set; }

        string TitleY { set; }

        /// <summary>
        /// Текущая ширина в mm
        /// </summary>
        float X { get; set; }

        /// <summary>
        /// Текущая высота в mm
        /// </summary>
        float Y { get; set; }
    }
    #endregion
}

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    #region Интерфейсы
    /// <summary>
    /// Each field has a main text area and an extra area used when the text does not fit. The
    /// converter always switches the extra area off.
    /// </summary>
    public interface IFieldLocation
    {
        /// <summary>
        /// Основная локация текста
        /// </summary>
        ITextLocation NormalLocation { get; set;}
        /// <summary>
        /// локация текста для расширения поля, если не поместился
        /// </summary>
        ITextLocation ExtraLocation { get; set;}
    }

    public interface IFieldSpecification : IFieldLocation
    {
        event EventHandler OnChange;

        /// <summary>
        /// Цвет поля
        /// </summary>
        Color Color { get; set;}

        /// <summary>
        /// Максимальная высота шрифта
        /// </summary>
        float MaxFontHeight { get; set;}

        /// <summary>
        /// Минимальная высота шрифта
        /// </summary>
        float MinFontHeight { get; set; }

        /// <summary>
        /// Имя шрифта
        /// </summary>
        string FontName { get; set;}

        /// <summary>
        /// Жирный
        /// </summary>
        bool Bold { get; set;}

        /// <summary>
        /// Наклонный
        /// </summary>
        bool Italic { get; set;}

        /// <summary>
        /// Каким методом печантаем
        /// </summary>
        bool TryNormal { get; set;}

        /// <summary>
        /// Видимое ли поле
        /// </summary>
        bool Enabled { get; set;}

        /// <summary>
        /// Имя поля
        /// </summary>
        string Name { get; set;}

        /// <summary>
        /// Был ли объект клонирован из тематических схем или нет
        /// </summary>
        bool IsCloned { get;set; }

        /// <summary>
        /// Клонировать
        /// </summary>
        IFieldSpecification Clone();
    }

    public interface IPageSpecification
    {
        event EventHandler OnChange;

        /// <summary>
        /// Фоновое изображение
        /// </summary>
        string BackgroundImagePath { get; set;}

        /// <summary>
        /// Страницы бланка
        /// </summary>
        IList Fields { get; }

        IFieldSpecification AddField(IFieldSpecification field);

        void RemoveField(IFieldSpecification field);
    }

    /// <summary>
    /// Coordinates and length are in the blank's units; FileUtils.Convert offsets them from the old
    /// settings.
    /// </summary>
    public interface ITextLineLocation
    {
        event EventHandler OnChange;

        /// <summary>
        /// Координата x
        /// </summary>
        float X { get; set; }

        /// <summary>
        /// Координата Y
        /// </summary>
        float Y { get; set; }

        /// <summary>
        /// Длина строки
        /// </summary>
        float Length { get; set; }

        /// <summary>
        /// Показывать ли, видимое ли
        /// </summary>
        bool Enabled { get; set; }

        /// <summary>
        /// Клонировать
        /// </summary>
        ITextLineLocation Clone();
    }

    public interface ITextLocation
    {
        /// <summary>
        /// Линии, не содержит self-ссылку. Тоесть каждый ITextLineLocation уникален.
        /// От одной линии до других линий кол-во сколько угодно.
        /// В стэке не передается.
        /// </summary>
        IList Lines { get; set; }

        void Add(ITextLineLocation textLocation);

        void Remove(ITextLineLocation textLocation);
        /// <summary>
        /// Клонировать. Но ConnectingLine не кланируется.
        /// </summary>
        /// <returns></returns>
        ITextLocation Clone();
    }

    public interface IView
    {
        event EventHandler OnChangeField;

        event EventHandler OnChangePage;

        ICustomBlank CurrentBlank { get; set;}

        IPageSpecification CurrentPage { get;set;}

        IFieldSpecification CurrentSpecification { get; set;}

        Image CurrentImage { get; set;}

        bool IsMultiselect { get;}

        void Attach(ICustomBlank blank);

        void AttachPage(int numPage);

        void ZoomReal();

        void ZoomAdapt();

        void Select(object o, bool mult);

        bool IsSelect(object o);
    }

    /// <summary>
    /// Тип переноса
    /// WrapType.Word - по слову
    /// WrapType.Char - по буквам
    /// </summary>
    public enum WrapType
    {
        /// <summary>
        /// Слово целиком либо переноситься целиком либо нет.
        /// </summary>
        Word,
        /// <summary>
        /// Разделение по буквам. Если буква не влезла переносится целиком.
        /// </summary>
        Char,
        /// <summary>
        /// Перенос по словам, комбинированый. Если не влезло слово, разделить его на буквы.
        /// </summary>
        Line,
    }
    #endregion
}
