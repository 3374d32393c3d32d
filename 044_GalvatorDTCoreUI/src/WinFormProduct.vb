Imports Galvator.DT.Core

''' <summary>
''' The products whose forms carry their own icon; each member has the value of its Product, so a
''' context's Product is compared with it directly.
''' </summary>
Public Enum WinFormProduct
  AtRisk = Product.Risk
  TopRank = Product.TopRank
  Evolver = Product.Evolver
  PrecisionTree = Product.PrecisionTree
  StatTools = Product.StatTools
  NeuralTools = Product.NeuralTools
  DecisionTools = Product.DTSuite
  ' Product has no member for it; the value is one no Product uses.
  Compliance = 100
End Enum
