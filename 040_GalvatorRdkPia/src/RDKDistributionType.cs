using System;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
	/// <summary>
	/// Types of distributions.
	/// Always use RDK-style names; do NOT use these enum values directly.
	/// </summary>
	[Guid("9A5B23B0-6CA7-11D5-92DE-000102610604")]
	public enum RDKDistributionType 
	{
		///<summary>No distribution type.</summary>
		RDKDistTypeNONE,
		///<summary>A Beta distribution.</summary>
		RDKDistTypeBETA,
		///<summary>A 4-parameter beta distribution.</summary>
		RDKDistTypeBETAGENERAL,
		///<summary>A subjective Beta distribution.</summary>
		RDKDistTypeBETASUBJ,
		///<summary>A binomial distribution.</summary>
		RDKDistTypeBINOMIAL,
		///<summary>A Chi-square distribution.</summary>
		RDKDistTypeCHISQ,
		///<summary>A cumulative distribution.</summary>
		RDKDistTypeCUMUL,
		///<summary>A discrete distribution.</summary>
		RDKDistTypeDISCRETE,
		///<summary>A discrete uniform distribution.</summary>
		RDKDistTypeDUNIFORM,
		///<summary>An error function distribution.</summary>
		RDKDistTypeERF,
		///<summary>An Erlang distribution.</summary>
		RDKDistTypeERLANG,
		///<summary>An exponential distribution.</summary>
		RDKDistTypeEXPON,
		///<summary>An extreme value distribution.</summary>
		RDKDistTypeEXTVALUE,
		///<summary>A gamma distribution.</summary>
		RDKDistTypeGAMMA,
		///<summary>A general distribution.</summary>
		RDKDistTypeGENERAL,
		///<summary>A geometric distribution.</summary>
		RDKDistTypeGEOMET,
		///<summary>A histogram.</summary>
		RDKDistTypeHISTOGRM,
		///<summary>A hypergeometric distribution.</summary>
		RDKDistTypeHYPERGEO,
		///<summary>An integer uniform distribution.</summary>
		RDKDistTypeINTUNIFORM,
		///<summary>An Inverse Gaussian distribution.</summary>
		RDKDistTypeINVGAUSS,
		///<summary>A logistic distribution.</summary>
		RDKDistTypeLOGISTIC,
		///<summary>A log-logistic distribution.</summary>
		RDKDistTypeLOGLOGISTIC,
		///<summary>A lognormal distribution.</summary>
		RDKDistTypeLOGNORM,
		///<summary>A lognormal distribution (2 Parameter version).</summary>
		RDKDistTypeLOGNORM2,
		///<summary>A negative binomial distribution.</summary>
		RDKDistTypeNEGBIN,
		///<summary>A normal distribution.</summary>
		RDKDistTypeNORMAL,
		///<summary>A Pareto distribution.</summary>
		RDKDistTypePARETO,
		///<summary>A Pareto distribution (2 Parameter version).</summary>
		RDKDistTypePARETO2,
		///<summary>A Pearson5 distribution.</summary>
		RDKDistTypePEARSON5,
		///<summary>A Pearson6 distribution.</summary>
		RDKDistTypePEARSON6,
		///<summary>A Pert distribution.</summary>
		RDKDistTypePERT,
		///<summary>A Poisson distribution.</summary>
		RDKDistTypePOISSON,
		///<summary>A Rayleigh distribution.</summary>
		RDKDistTypeRAYLEIGH,
		///<summary>A Student's "t" distribution.</summary>
		RDKDistTypeSTUDENT,
		///<summary>A triangular distribution.</summary>
		RDKDistTypeTRIANG,
		///<summary>A generalized triangular distribution.</summary>
		RDKDistTypeTRIGEN,
		///<summary>A continuous uniform distribution.</summary>
		RDKDistTypeUNIFORM,
		///<summary>A Weibull distribution.</summary>
		RDKDistTypeWEIBULL
	}
}
