namespace GALRIRIX.Interop.Application1C
{
    /// <summary>
    /// Преобразователь типов значений между .NET и Аналитики.
    /// </summary>
    public class TypesUtils
    {
        /// <summary>
        /// Преобразоавние Double к Boolean.
        /// </summary>
        /// <param name="value">
        /// Double - преобразуемое значение.
        /// </param>
        /// <returns>
        /// Boolean результат конвертации.
        /// </returns>
        public static bool DoubleToBool(object value)
        {
            // Boxed Equals compares type as well as value: a double 1.0 gives true, but an int 1
            // gives false. A null value throws.
            if (value.Equals(1.0))
                return true;
            return false;
        }

        /// <summary>
        /// Преобразование Boolean к Double для передачи в аналитику.
        /// </summary>
        /// <param name="value">
        /// Boolean - преобразуемое значение.
        /// </param>
        /// <returns>
        /// Double результат конвертации.
        /// </returns>
        public static object BoolToDouble(bool value)
        {
            // The inverse mapping, so values round-trip through DoubleToBool.
            if (value)
                return 1.0;
            return 0.0;
        }

        /// <summary>
        /// Преобразование аргументов .NET в аргументы для передачи вызываемому методу аналитики.
        /// </summary>
        /// <param name="args">
        /// Object[] - аргументы .NET.
        /// </param>
        /// <returns>
        /// Object[] результат конвертации.
        /// </returns>
        public static object[] Convert(object[] args)
        {
            // Builds a new array and leaves the source untouched. Only bool items are converted;
            // all other items are passed through as the same references. Null args throws.
            object[] newArgs = new object[args.Length];

            for (int i = 0; i < args.Length; i++)
                if (args[i] is bool)
                    newArgs[i] = BoolToDouble((bool)args[i]);
                else
                    newArgs[i] = args[i];
            return newArgs;
        }
    }
}
