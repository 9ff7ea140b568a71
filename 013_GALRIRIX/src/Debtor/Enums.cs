// The kinds the debtor-family models of versions 6.200-6.400 name and no file declares, each in
// the namespace its models use. Members are those the models and the 6.300/6.400 steps name; the
// stored values follow the order of Debtor.DebtorRecord's enums (full, half, not paid; no notice,
// 18, 23; none, child) where the same thing stands there.

namespace Debtor
{
    public enum LivingWageKind { Whole = 0, Half = 1, None = 2 }

    public enum NotifyAge { noNotify = 0, age18 = 1, age23 = 2 }

    public enum AgeNotifyCode { NoNotify = 0, Age18 = 1, Age23 = 2 }
}

namespace Dependents
{
    public enum AgeNotifyMode { NoNotify = 0, Age18 = 1, Age23 = 2 }
}

namespace Addresses
{
    public enum FoundationKind { Solution = 0, Definition = 1, Aforemention = 2 }
}

namespace Addresses2
{
    public enum LivingWageLevel { Full = 0, Half = 1, NoPay = 2 }

    public enum LivingWageCode { Full = 0, Half = 1, Missing = 2 }

    public enum RelationshipType { Spouse = 0, Widow = 1, Child = 2, Heir = 3, UnknownDependent = 4 }
}

namespace DebtorAddress
{
    public enum FoundationTypeSource { Solution = 0, Definition = 1, Aforemention = 2 }

    public enum SourceRelationship { None = 0, Child = 1 }

    public enum CertificateType6200 { NotFillIn = 0, BirthCertificate = 1, AdoptionCertificate = 2 }
}

namespace DebtorFinance
{
    public enum CertificateKind
    {
        BirthCertificate = 0, AdoptionCertificate = 1, MarriageCertificate = 2, DivorceCertificate = 3,
        DeathCertificate = 4, LegacyCertificate = 5, ProvidedPassport = 6,
        Marriage = MarriageCertificate, Divorce = DivorceCertificate, Death = DeathCertificate,
    }

    public enum CertificateKind2
    {
        NotFillIn = 0, BirthCertificate = 1, AdoptionCertificate = 2, MarriageCertificate = 3,
        DivorceCertificate = 4, DeathCertificate = 5, LegacyCertificate = 6,
    }
}

namespace Statements
{
    public enum DecisionTypeEnum { Solution = 0, Definition = 1, Aforemention = 2 }
}
