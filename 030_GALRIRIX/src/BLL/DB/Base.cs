/*
 * Static data helpers: both FillDataset overloads run a text SQL command against the IRootDataSet
 * connection string and load the rows into its RootDataSet under the table name descriptor.LName.
 * PrepareList copies any enumerable into a new BLLList.
 */
namespace GALRIRIX.BLL.DB
{
	using System;
	using System.Collections;
	using System.Data.SqlClient;

	using GALRIRIX.Common.DataMap;

	public class Base
	{
		public static void FillDataset(IRootDataSet ds, string commandText, ITableD descriptor)
		{
			Microsoft.ApplicationBlocks.Data.SqlHelper.FillDataset(
				ds.ConnectionString, 
				System.Data.CommandType.Text, 
				commandText, 
				ds.RootDataSet, 
				new string[] {descriptor.LName});
		}
		/// <summary>
		/// Same as the overload above, with parameters passed to the command.
		/// </summary>
		public static void FillDataset(IRootDataSet ds, string commandText, ITableD descriptor, params SqlParameter[] commandParameters)
		{
			Microsoft.ApplicationBlocks.Data.SqlHelper.FillDataset(
				ds.ConnectionString,
				System.Data.CommandType.Text,
				commandText,
				ds.RootDataSet,
				new string[] {descriptor.LName},
				commandParameters);
		}

		/// <summary>
		/// Создает список BLLList, поддерживающий IBindingList и предоставляющий возможность отслеживать результат транзакции
		/// для элементов.
		/// Временная мера для обеспечения работы списков
		/// </summary>
		public static IList PrepareList(Type containedType, bool DeleteOnCommit, IEnumerable e)
		{
			// Each element goes through BLLList.Add, so every element must be a BaseWrapper, and
			// it ends up linked to this new list.
			BLLList result=new BLLList(containedType, DeleteOnCommit);
			
			foreach(object o in e)
			{
				result.Add(o);
			}

			return result;
		}
	}
}
