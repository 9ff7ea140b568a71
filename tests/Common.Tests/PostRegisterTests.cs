/*
 * Covers postal registers: printing an inventory through an RTF template with <<...>> placeholders
 * and a foreach loop, the printed state of a register as the properties control loads one register
 * after another, and the read-only inventory grid giving its items back on save.
 */
using System.Collections.Generic;
using System.IO;
using GALRIRIX.PostRegisters;
using GALRIRIX.PostRegisters.Mock;
using GALRIRIX.UDoc.Reportf;
using Xunit;

namespace Common.Tests
{
	public class PostRegisterTests
	{
		[Fact]
		public void InventoryIsPrintedThroughItsRtfTemplate()
		{
			Inventory inventory = new Inventory();
			inventory.NameContainer = "Ценное письмо";
			inventory.ToName = "Арбитражный суд";
			inventory.SenderList.Add("Иванов И.И.");
			InventoryItem claim = new InventoryItem(inventory);
			claim.Subject = "Заявление";
			claim.Count = 2;
			claim.DeclaredValue = 10;
			inventory.Items.Add(claim);
			InventoryItem copy = new InventoryItem(inventory);
			copy.Subject = "Копия";
			copy.Count = 1;
			copy.DeclaredValue = 5.5f;
			inventory.Items.Add(copy);

			string template = Path.GetTempFileName();
			string report = Path.GetTempFileName();
			// Per the expected output, MailType, Mail.Name and From.Name take the inventory's
			// container name, addressee and sender. The loop writes one line per item, and Total
			// sums the items: counts 2+1 = 3 and declared values 10+5.5 = 15.50 under the format
			// "0.00".
			File.WriteAllText(template, @"{\rtf1 <<MailType>>: <<Mail.Name>> from <<From.Name>>\par "
				+ @"<<foreach item in Includes>><<item.Name>> <<item.Count>>\par <<end>>"
				+ @"Total <<Total.Count>> <<Format(Total.DeclaredValue, ""0.00"")>>}");
			Store store = new Store();
			store.AddObject(inventory);
			store.AddFunctions(new StandartFunctions());

			ReportRtfTemplates.Generate(template, new Context(store), report);

			Assert.Equal(@"{\rtf1 \u1062?\u1077?\u1085?\u1085?\u1086?\u1077? \u1087?\u1080?\u1089?\u1100?\u1084?\u1086?: "
				+ @"\u1040?\u1088?\u1073?\u1080?\u1090?\u1088?\u1072?\u1078?\u1085?\u1099?\u1081? \u1089?\u1091?\u1076? "
				+ @"from \u1048?\u1074?\u1072?\u1085?\u1086?\u1074? \u1048?.\u1048?.\par "
				+ @"\u1047?\u1072?\u1103?\u1074?\u1083?\u1077?\u1085?\u1080?\u1077? 2\par \u1050?\u1086?\u1087?\u1080?\u1103? 1\par "
				+ @"Total 3 15,50}",
				File.ReadAllText(report, System.Text.Encoding.GetEncoding(1251)));
		}

		[Fact]
		public void RegisterLoadedAfterAPrintedOneIsSavedAsNotPrinted()
		{
			// The first register is printed and dated, and the second is not. Loading the second
			// after the first and then saving must not carry the printed state over to it.
			PostRegister printed = new PostRegister { m_Number = "1", m_Name = "", m_CanBePrinted = true, m_IsPrinted = true, m_DatePrinted = new System.DateTime(2026, 3, 10) };
			PostRegister fresh = new PostRegister { m_Number = "2", m_Name = "", m_CanBePrinted = true };
			using (PostRegisterProperties properties = new PostRegisterProperties())
			{
				properties.DataLoad(printed);
				properties.DataLoad(fresh);
				properties.DateSave();
			}
			Assert.False(fresh.IsPrinted);
		}

		[Fact]
		public void ReadOnlyInventoryKeepsItsItemsOnSave()
		{
			InventoryItem item = new InventoryItem(new Inventory()) { Number = "1", Subject = "Заявление", Count = 3, DeclaredValue = 10 };
			using (UCInventoryItems grid = new UCInventoryItems())
			{
				// Even with the grid read-only, DataSave into an empty list gives back the loaded
				// item's count and number.
				grid.ReadOnly = true;
				grid.DataLoad(new List<IInventoryItem> { item });
				List<IInventoryItem> saved = new List<IInventoryItem>();
				grid.DataSave(saved);
				Assert.Equal(3, saved[0].Count);
				Assert.Equal("1", saved[0].Number);
			}
		}
	}
}
