// Stand-in for the Morpher namespace of the Russian declension library (not served): 003, 004
// and 005 import it and use none of its members; it holds the case list the declension here uses.
namespace Morpher
{
    public enum Падеж
    {
        Именительный,
        Родительный,
        Дательный,
        Винительный,
        Творительный,
        Предложный
    }
}
