using System;

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
    /// <summary>
    /// Вкладка просмотра/редактирования операций поступления: те же поля, что у списания, с
    /// подписями для дохода.
    /// </summary>
    public class UCIncome : UCOutcome
    {
        public override Type CurrentType
        {
            get { return typeof(Income); }
        }

        public UCIncome()
        {
            lblPayer.Text = "Плательщик:";
            Label3.Text = "Куда поступают средства";
            Label4.Text = "На счет:";
            lblCategory.Text = "Категория дохода:";
            lblSubcategory.Text = "Подкатегория дохода:";
        }
    }
}
