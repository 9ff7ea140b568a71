namespace GALRIRIX.PrintEnvelope
{
    /// <summary>
    /// Принтер: его параметры и вывод на него
    /// </summary>
    public interface IPrinter : IPrinterParams, IPrinterOutput
    {
    }
}
