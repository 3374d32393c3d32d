''' <summary>Products of the suite; the add-in values match the product numbers kept in the registry.</summary>
Public Enum Product
    Unknown = -1
    Risk = 0
    TopRank = 1
    Evolver = 2
    PrecisionTree = 3
    StatTools = 5
    NeuralTools = 7
    BigPicture = 8
    DTSuite = 9
    PCR = 10
    DtasRuntime
    Decision
    EvidentialLibrary
    Navigator
    GalvatorServer
    Simulation
    PDT8BruceUpdate
    ProjectBrowser
    Boast
    Enterprise
    General
    Industrial
    Libraries
    Match_Deep
    PROTECTDS
    Package
    ProjectModelBuilder
    RiskMNM
    dt
    dtFit
    dtPro
    dtViewer
    dtWizard
    KioskClient
End Enum
