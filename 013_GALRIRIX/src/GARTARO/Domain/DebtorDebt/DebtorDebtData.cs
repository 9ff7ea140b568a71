namespace GARTARO.Domain.DebtorDebt
{
    /// <summary>
    /// The claim work on a receivable, kept as JSON in DeptorsDebt.debt_pretenzion (written by the
    /// 3.150 update, read by the document generation). Text fields hold dates and numbers as typed.
    /// </summary>
    public class DebtPretenzionInfoData
    {
        public bool IsSend { get; set; }
        public string SendDate { get; set; } = string.Empty;
        public bool IsAnswerReceived { get; set; }
        public string AnswerReceivedDate { get; set; } = string.Empty;
        public string ApprovedSumm { get; set; } = string.Empty;
        public string Notes { get; set; } = string.Empty;
        public string DocSeries { get; set; } = string.Empty;
        public string DocNumber { get; set; } = string.Empty;
        public string DocDate { get; set; } = string.Empty;
        public string CaseNumber { get; set; } = string.Empty;
        public string CourtTitle { get; set; } = string.Empty;
        public string NumberOfEnforcementProceedings { get; set; } = string.Empty;
        public string DateOfInitiationOfEnforcementProceedings { get; set; } = string.Empty;
        public string NameOfTheBailiff { get; set; } = string.Empty;
    }

    /// <summary>The sale of a receivable, kept as JSON in DeptorsDebt.debt_sale.</summary>
    public class DebtSaleData
    {
        public bool IsSold { get; set; }
        public string SoldSum { get; set; } = string.Empty;
        public string SoldDate { get; set; } = string.Empty;
        public string SoldDocNum { get; set; } = string.Empty;
        public string Notes { get; set; } = string.Empty;
    }

    /// <summary>The enforcement document of a receivable, as JSON in DeptorsDebt.debt_executive_documents (read by the document generation).</summary>
    public class DebtExecutiveDocumentsData
    {
        public string DocSeries { get; set; } = string.Empty;
        public string DocNumber { get; set; } = string.Empty;
        public string DocDate { get; set; } = string.Empty;
        public string NumberOfEnforcementProceedings { get; set; } = string.Empty;
        public string DateOfInitiationOfEnforcementProceedings { get; set; } = string.Empty;
        public string NameOfTheBailiff { get; set; } = string.Empty;
    }

    /// <summary>The court case on a receivable, as JSON in DeptorsDebt.debt_court.</summary>
    public class DebtCourtData
    {
        public string CaseNumber { get; set; } = string.Empty;
        public string CourtTitle { get; set; } = string.Empty;
        public string SendDate { get; set; } = string.Empty;
    }

    /// <summary>The bankruptcy case of the receivable's debtor, as JSON in DeptorsDebt.debtor_bankruptcy.</summary>
    public class DebitorBankruptcyData
    {
        public string CaseNumber { get; set; } = string.Empty;
    }

    /// <summary>
    /// DeptorsDebt.DebtStatus, as the update SQL reads it: 1 exact, 2 written off, 3 sold; 0 a
    /// receivable with none of these.
    /// </summary>
    public enum DebtStatus : byte
    {
        New = 0,
        Exact = 1,
        Written = 2,
        Sold = 3,
    }
}
