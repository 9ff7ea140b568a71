using GALRIRIX.Merger;
using GALRIRIX.Economic.Subjects.Merger;

namespace GALRIRIX.Economic.Subjects
{
    /// <summary>
    /// Поля слияния контрагентов.
    /// </summary>
    public static class MergeUtil
    {
        /// <summary>
        /// Новый массив стандартных полей слияния для типа контрагента s; вызывающий может его
        /// дополнять.
        /// </summary>
        public static IFieldSpecifier[] ThisAttributeFieldSpecifiers ( ISubject s )
        {
            return StandardFieldSpecifiers.Get ( s );
        }
    }
}
