''' <summary>Editions a licence can be for.</summary>
Public Enum ProductEdition
    ''' <summary>
    ''' Only None has an explicit value; every other member is numbered by position, Standard 1
    ''' through PlatformMath 30, so inserting or reordering renumbers those after it.
    ''' </summary>
    None = 0
    Standard
    Professional
    Industrial
    Classic
    Enterprise
    Industrial2
    Business
    Normal
    Student
    DecisionToolsSuite
    Addin
    Basic
    BigPicture
    EnterpriseTeam
    Evaluation
    EvolverStandard
    Firm
    Floating
    ModelIntegrator
    ModelStudio
    OptimizationAutomation
    PrisalinEduAcademic
    PrisalinEduFaculty
    PrisalinEduStudent
    ProfessionalPlus
    Reserved
    Standalone
    StandardAcademic
    Textbook
    PlatformMath
End Enum
