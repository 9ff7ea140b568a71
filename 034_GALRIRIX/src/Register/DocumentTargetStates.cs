/*
 * Names the states of a document target; each one is tagged through CodeAndDescription with a
 * one-letter code and a description.
 */
namespace GALRIRIX.Register
{
	public enum DocumentTargetStates
	{
		[GALRIRIX.Common.DataMap.CodeAndDescription("С", "Создано")]
		Created,
		[GALRIRIX.Common.DataMap.CodeAndDescription("U", "Опубликовано")]
		Publicated,
		[GALRIRIX.Common.DataMap.CodeAndDescription("P", "Упаковано")]
		Packed,
		[GALRIRIX.Common.DataMap.CodeAndDescription("D", "Отправлено")]
		Dispatched,
		[GALRIRIX.Common.DataMap.CodeAndDescription("L", "Получено")]
		Confirm
	}
}
