/*
 * Builds default distribution formulas, sorts fit results, lists the distribution IDs a category
 * offers, and sets up web and desktop input controls and labels for distribution arguments.
 * DefaultDistributionDefinition picks a numeric or a date template; date templates get dates
 * around today filled in and a RiskIsDate flag added, and both kinds then have their separators
 * switched to the current culture's list separator. SortFitResults orders results by the chosen
 * statistic, then moves the first N entries, N being the number of invalid fits, to the end; the
 * collection overload copies into an array and delegates. The web and WinForms label methods share
 * one flow: ask the fit library for the argument name, and fall back to the property name when
 * that call returns non-zero. All members are static and share no state.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using static Galvator.DecisionTools.RiskCustomRuntime.FitLib;
using Galvator.DecisionTools.RiskCustomRuntime;
using Galvator.DecisionTools.Core;
// Core and the runtime both hold a FitLib: the runtime's is meant here.
using FitLib = Galvator.DecisionTools.RiskCustomRuntime.FitLib;
using System.Globalization;
using System.Net;
using System.Windows.Forms;
using System.Drawing;


namespace Galvator.DecisionTools.WelleTo
{
    internal partial class Utilities
    {
        //The following function is used by all modules to produce the standard distribution open definition
        //PAL 1.2 Mod - Adding support for string and date cells.
        //PAL - Also localizing instead of just returning US format definitions.
        internal static string DefaultDistributionDefinition(FitLibDistributionID p_DistributionType, bool p_DateMode)
        {
            // Every path below either assigns a formula or throws from the template switch, so the
            // value returned is never null.
            string outputDistributionDefinition = null;
            // Date templates come back with their date tokens already replaced and a
            // RiskIsDate(TRUE) flag appended, so only separator localization remains for both
            // modes.
            if (p_DateMode)
            {
                outputDistributionDefinition = DefaultDistributionDefinition_USFormat_DateMode(p_DistributionType);
            }
            else
            {
                outputDistributionDefinition = DefaultDistributionDefinition_USFormat_NumericMode(p_DistributionType);
            }

            //PAL 1.2 Mod - Date/Sting Mode. Replaced with localized US format string.
            string l_currentCultureListSeparator = CultureInfo.CurrentCulture.TextInfo.ListSeparator;
            // Templates are written with "," between arguments. For a culture whose list separator
            // is ";", "RiskBeta(2,2)" becomes "RiskBeta(2;2)".
            if (l_currentCultureListSeparator != ",")
            {
                // This also rewrites the commas inside the inserted dates' joined XARRAY list and
                // inside nested calls, because the replacement runs over the whole string.
                outputDistributionDefinition = outputDistributionDefinition.Replace(",", l_currentCultureListSeparator);
            }

            // Runs even when the separator is ",", so array items written with ";" in the
            // templates always end up with the list separator. In a "," culture
            // "RiskCumul(0,5,{1;2;3;4},{.2;.4;.7;.8})" becomes
            // "RiskCumul(0,5,{1,2,3,4},{.2,.4,.7,.8})". In a ";" culture both replacements produce
            // ";".
            outputDistributionDefinition = outputDistributionDefinition.Replace(";", l_currentCultureListSeparator);

            // Decimal points such as ".5" are left untouched; only the separators are localized.
            return outputDistributionDefinition;
        }

        //PAL 1.2 Mod - Removed an improper statute on beta, and added additional distributions into the function.
        //PAL - Provides default value for distributions with numeric parameters
        private static string DefaultDistributionDefinition_USFormat_NumericMode(FitLibDistributionID p_DistributionType)
        {
            // Stays null only until the switch assigns it; an unlisted ID throws instead.
            string outputDistributionDefinition = null;
            // Each ID maps to one fixed formula in US format. Arrays use ";" between items, except
            // Resample, which uses ","; both forms end up as the list separator once
            // DefaultDistributionDefinition localizes the string.
            switch (p_DistributionType)
            {
                case FitLibDistributionID.Beta:
                    outputDistributionDefinition = "RiskBeta(2,2)";
                    break;
                case FitLibDistributionID.BetaGeneral:
                    outputDistributionDefinition = "RiskBetaGeneral(2,2,0,1)";
                    break;
                case FitLibDistributionID.BetaSubj:
                    outputDistributionDefinition = "RiskBetaSubj(0,3,4,10)";
                    break;
                case FitLibDistributionID.Binomial:
                    outputDistributionDefinition = "RiskBinomial(5,.5)";
                    break;
                case FitLibDistributionID.Burr12:
                    outputDistributionDefinition = "RiskBurr12(0,1,2,2)";
                    break;
                case FitLibDistributionID.Cauchy:
                    outputDistributionDefinition = "RiskCauchy(0,1)";
                    break;
                case FitLibDistributionID.Compound:
                    // Nested distributions are plain text here; their inner commas are localized
                    // together with the outer ones.
                    outputDistributionDefinition = "RiskCompound(RiskGeomet(.5),RiskLognorm(1,1))";
                    break;
                case FitLibDistributionID.ChiSq:
                    outputDistributionDefinition = "RiskChiSq(5)";
                    break;
                case FitLibDistributionID.Cumul:
                    // Four X values pair with four cumulative probabilities between the fixed
                    // minimum 0 and maximum 5.
                    outputDistributionDefinition = "RiskCumul(0,5,{1;2;3;4},{.2;.4;.7;.8})";
                    break;
                case FitLibDistributionID.CumulD:
                    // Same shape as Cumul, with the probabilities listed in the reverse order.
                    outputDistributionDefinition = "RiskCumulD(0,5,{1;2;3;4},{.8;.7;.4;.2})";
                    break;
                case FitLibDistributionID.Dagum:
                    outputDistributionDefinition = "RiskDagum(0,1,2,2)";
                    break;
                case FitLibDistributionID.Discrete:
                    // The second array holds one weight for each value in the first, four each.
                    outputDistributionDefinition = "RiskDiscrete({1;2;3;4},{2;1;2;1})";
                    break;
                case FitLibDistributionID.DUniform:
                    outputDistributionDefinition = "RiskDUniform({1;2;3;4})";
                    break;
                case FitLibDistributionID.Erf:
                    outputDistributionDefinition = "RiskErf(1)";
                    break;
                case FitLibDistributionID.Erlang:
                    outputDistributionDefinition = "RiskErlang(2,1)";
                    break;
                case FitLibDistributionID.Expon:
                    outputDistributionDefinition = "RiskExpon(1)";
                    break;
                case FitLibDistributionID.ExtValue:
                    outputDistributionDefinition = "RiskExtValue(1,1)";
                    break;
                case FitLibDistributionID.FatigueLife:
                    outputDistributionDefinition = "RiskFatigueLife(0,1,2)";
                    break;
                case FitLibDistributionID.Frechet:
                    outputDistributionDefinition = "RiskFrechet(0,1,2)";
                    break;
                case FitLibDistributionID.Gamma:
                    outputDistributionDefinition = "RiskGamma(2,1)";
                    break;
                case FitLibDistributionID.General:
                    outputDistributionDefinition = "RiskGeneral(0,5,{1;2;3;4},{2;1;2;1})";
                    break;
                case FitLibDistributionID.Geomet:
                    outputDistributionDefinition = "RiskGeomet(.5)";
                    break;
                case FitLibDistributionID.Histogrm:
                    outputDistributionDefinition = "RiskHistogrm(0,5,{1;2;3;4})";
                    break;
                case FitLibDistributionID.Hypergeo:
                    outputDistributionDefinition = "RiskHypergeo(3,3,6)";
                    break;
                case FitLibDistributionID.HypSecant:
                    outputDistributionDefinition = "RiskHypSecant(0,1)";
                    break;
                case FitLibDistributionID.IntUniform:
                    outputDistributionDefinition = "RiskIntUniform(1,8)";
                    break;
                case FitLibDistributionID.InvGauss:
                    outputDistributionDefinition = "RiskInvGauss(1,1)";
                    break;
                case FitLibDistributionID.JohnsonSB:
                    outputDistributionDefinition = "RiskJohnsonSB(1,1,0,1)";
                    break;
                case FitLibDistributionID.JohnsonSU:
                    outputDistributionDefinition = "RiskJohnsonSU(1,1,0,3)";
                    break;
                case FitLibDistributionID.JohnsonMoments:
                    outputDistributionDefinition = "RiskJohnsonMoments(0,1,0,3)";
                    break;
                case FitLibDistributionID.Kumaraswamy:
                    outputDistributionDefinition = "RiskKumaraswamy(2,2,0,1)";
                    break;
                case FitLibDistributionID.Logistic:
                    outputDistributionDefinition = "RiskLogistic(0,1)";
                    break;
                case FitLibDistributionID.Loglogistic:
                    outputDistributionDefinition = "RiskLoglogistic(0,5,5)";
                    break;
                case FitLibDistributionID.Lognorm:
                    outputDistributionDefinition = "RiskLognorm(1,1)";
                    break;
                case FitLibDistributionID.Lognorm2:
                    outputDistributionDefinition = "RiskLognorm2(0,1)";
                    break;
                case FitLibDistributionID.NegBin:
                    outputDistributionDefinition = "RiskNegBin(1,.5)";
                    break;
                case FitLibDistributionID.Normal:
                    outputDistributionDefinition = "RiskNormal(0,1)";
                    break;
                case FitLibDistributionID.Pareto:
                    outputDistributionDefinition = "RiskPareto(2,1)";
                    break;
                case FitLibDistributionID.Pareto2:
                    outputDistributionDefinition = "RiskPareto2(3,3)";
                    break;
                case FitLibDistributionID.Pearson5:
                    outputDistributionDefinition = "RiskPearson5(3,3)";
                    break;
                case FitLibDistributionID.Pearson6:
                    outputDistributionDefinition = "RiskPearson6(2,5,1)";
                    break;
                case FitLibDistributionID.PERT:
                    outputDistributionDefinition = "RiskPert(0,4,10)";
                    break;
                case FitLibDistributionID.Poisson:
                    outputDistributionDefinition = "RiskPoisson(1)";
                    break;
                case FitLibDistributionID.Rayleigh:
                    outputDistributionDefinition = "RiskRayleigh(1)";
                    break;
                case FitLibDistributionID.Reciprocal:
                    outputDistributionDefinition = "RiskReciprocal(1,2)";
                    break;
                case FitLibDistributionID.Resample:
                    // The array is written with "," rather than ";"; after localization both forms
                    // give the same text.
                    outputDistributionDefinition = "RiskResample(1,{1,2,3,4,5})";
                    break;
                case FitLibDistributionID.Splice:
                    outputDistributionDefinition = "RiskSplice(RiskNormal(0,1),RiskNormal(1,2),1)";
                    break;
                case FitLibDistributionID.Student:
                    outputDistributionDefinition = "RiskStudent(6)";
                    break;
                case FitLibDistributionID.Triang:
                    outputDistributionDefinition = "RiskTriang(-2,0,3)";
                    break;
                case FitLibDistributionID.Trigen:
                    outputDistributionDefinition = "RiskTrigen(0,1,4,10,90)";
                    break;
                case FitLibDistributionID.Uniform:
                    outputDistributionDefinition = "RiskUniform(-1,1)";
                    break;
                case FitLibDistributionID.Weibull:
                    outputDistributionDefinition = "RiskWeibull(2,1)";
                    break;
                case FitLibDistributionID.Vary:
                    // The escaped quotes put a quoted text argument into the formula; it contains
                    // no "," or ";", so localization leaves it alone.
                    outputDistributionDefinition = "RiskVary(10,-10,10,0,5,\"Uniform\")";
                    break;
                case FitLibDistributionID.Bernoulli:
                    outputDistributionDefinition = "RiskBernoulli(.5)";
                    break;
                case FitLibDistributionID.DoubleTriang:
                    outputDistributionDefinition = "RiskDoubleTriang(-2,0,3,.4)";
                    break;
                case FitLibDistributionID.ExtValueMin:
                    outputDistributionDefinition = "RiskExtValueMin(1,1)";
                    break;
                case FitLibDistributionID.F:
                    outputDistributionDefinition = "RiskF(3,3)";
                    break;
                case FitLibDistributionID.Laplace:
                    outputDistributionDefinition = "RiskLaplace(0,1)";
                    break;
                case FitLibDistributionID.Levy:
                    outputDistributionDefinition = "RiskLevy(0,1)";
                    break;
                default:
                    // IDs with no case here throw rather than returning null, so adding an ID to
                    // FitLibDistributionID also needs a case in this switch and in the date-mode
                    // switch.
                    throw new RiskExceptionArgumentNotListedInEnumeration("DistributionType", "FitLibDistributionID", p_DistributionType);
            }

            return outputDistributionDefinition;
        }

        //PAL 1.2 - The follow routine appends the DateMode flag to the generated default guess
        internal static string DefaultDistributionDefinition_USFormat_DateMode(FitLibDistributionID p_DistributionType)
        {
            // Templates here carry tokens that are replaced with real dates after the switch.
            string outputDistributionDefinition = null;
            // One-date arguments use TODAY, ranges use the _DM3_/_DP3_ or _DM4_/_DP4_ pairs, and
            // distributions with no location argument are moved onto today with RiskShift(TODAY).
            switch (p_DistributionType)
            {
                case FitLibDistributionID.Beta:
                    outputDistributionDefinition = "RiskBeta(2,2,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.BetaGeneral:
                    outputDistributionDefinition = "RiskBetaGeneral(2,2,_DM3_,_DP3_)";
                    break;
                case FitLibDistributionID.BetaSubj:
                    outputDistributionDefinition = "RiskBetaSubj(_DM4_,TOMORROW,TODAY,_DP3_)";
                    break;
                case FitLibDistributionID.Binomial:
                    outputDistributionDefinition = "RiskBinomial(5,.5,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Burr12:
                    outputDistributionDefinition = "RiskBurr12(TODAY,1,2,2)";
                    break;
                case FitLibDistributionID.Cauchy:
                    outputDistributionDefinition = "RiskCauchy(TODAY,1)";
                    break;
                case FitLibDistributionID.ChiSq:
                    outputDistributionDefinition = "RiskChiSq(5,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Compound:
                    outputDistributionDefinition = "RiskCompound(RiskGeomet(0.5),RiskLognorm(1,1),RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Cumul:
                    // XARRAY expands to three dates, which is why each date-mode array of
                    // probabilities or weights has exactly three entries.
                    outputDistributionDefinition = "RiskCumul(_DM4_,_DP4_,{XARRAY},{.2,.6,.7})";
                    break;
                case FitLibDistributionID.CumulD:
                    outputDistributionDefinition = "RiskCumulD(_DM4_,_DP4_,{XARRAY},{.8,.4,.3})";
                    break;
                case FitLibDistributionID.Dagum:
                    outputDistributionDefinition = "RiskDagum(TODAY,1,2,2)";
                    break;
                case FitLibDistributionID.Discrete:
                    outputDistributionDefinition = "RiskDiscrete({XARRAY},{.2,.5,.3})";
                    break;
                case FitLibDistributionID.DUniform:
                    outputDistributionDefinition = "RiskDUniform({XARRAY})";
                    break;
                case FitLibDistributionID.Erf:
                    outputDistributionDefinition = "RiskErf(.5,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Erlang:
                    outputDistributionDefinition = "RiskErlang(2,1,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Expon:
                    outputDistributionDefinition = "RiskExpon(2,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.ExtValue:
                    outputDistributionDefinition = "RiskExtValue(TODAY,1)";
                    break;
                case FitLibDistributionID.FatigueLife:
                    outputDistributionDefinition = "RiskFatigueLife(TODAY,1,2)";
                    break;
                case FitLibDistributionID.Frechet:
                    outputDistributionDefinition = "RiskFrechet(TODAY,1,2)";
                    break;
                case FitLibDistributionID.Gamma:
                    outputDistributionDefinition = "RiskGamma(2,1,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.General:
                    outputDistributionDefinition = "RiskGeneral(_DM4_,_DP4_,{XARRAY},{2,5,3})";
                    break;
                case FitLibDistributionID.Geomet:
                    outputDistributionDefinition = "RiskGeomet(.5,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Histogrm:
                    // This array is written with ";" and left as is; DefaultDistributionDefinition
                    // turns it into the list separator.
                    outputDistributionDefinition = "RiskHistogrm(_DM3_,_DP3_,{1;2;3;4})";
                    break;
                case FitLibDistributionID.Hypergeo:
                    outputDistributionDefinition = "RiskHypergeo(5,7,12,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.HypSecant:
                    outputDistributionDefinition = "RiskHypSecant(TODAY,2)";
                    break;
                case FitLibDistributionID.IntUniform:
                    outputDistributionDefinition = "RiskIntUniform(_DM3_,_DP3_)";
                    break;
                case FitLibDistributionID.InvGauss:
                    outputDistributionDefinition = "RiskInvGauss(2,2,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.JohnsonMoments:
                    outputDistributionDefinition = "RiskJohnsonMoments(TODAY,2,0,3)";
                    break;
                case FitLibDistributionID.JohnsonSB:
                    outputDistributionDefinition = "RiskJohnsonSB(1,1,_DM3_,_DP3_)";
                    break;
                case FitLibDistributionID.JohnsonSU:
                    outputDistributionDefinition = "RiskJohnsonSU(1,1,TODAY,1)";
                    break;
                case FitLibDistributionID.Kumaraswamy:
                    outputDistributionDefinition = "RiskKumaraswamy(2,2,_DM3_,_DP3_)";
                    break;
                case FitLibDistributionID.Logistic:
                    outputDistributionDefinition = "RiskLogistic(TODAY,1)";
                    break;
                case FitLibDistributionID.Loglogistic:
                    outputDistributionDefinition = "RiskLogLogistic(TODAY,5,5)";
                    break;
                case FitLibDistributionID.Lognorm:
                    outputDistributionDefinition = "RiskLognorm(2,2,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Lognorm2:
                    outputDistributionDefinition = "RiskLognorm2(0,1,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.NegBin:
                    outputDistributionDefinition = "RiskNegBin(1,.5,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Normal:
                    outputDistributionDefinition = "RiskNormal(TODAY,2)";
                    break;
                case FitLibDistributionID.Pareto:
                    outputDistributionDefinition = "RiskPareto(3,3,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Pareto2:
                    outputDistributionDefinition = "RiskPareto2(3,3,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Pearson5:
                    outputDistributionDefinition = "RiskPearson5(3,4,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Pearson6:
                    outputDistributionDefinition = "RiskPearson6(2,5,3,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.PERT:
                    outputDistributionDefinition = "RiskPert(_DM3_,TODAY,_DP3_)";
                    break;
                case FitLibDistributionID.Poisson:
                    outputDistributionDefinition = "RiskPoisson(2,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Rayleigh:
                    outputDistributionDefinition = "RiskRayleigh(2,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Reciprocal:
                    outputDistributionDefinition = "RiskReciprocal(1,2,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Resample:
                    outputDistributionDefinition = "RiskResample(1,{XARRAY})";
                    break;
                case FitLibDistributionID.Splice:
                    // YESTERDAY and TOMORROW give the two spliced normals locations one day either
                    // side of the TODAY splice point.
                    outputDistributionDefinition = "RiskSplice(RiskNormal(YESTERDAY,1),RiskNormal(TOMORROW,2),TODAY)";
                    break;
                case FitLibDistributionID.Student:
                    outputDistributionDefinition = "RiskStudent(6,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Triang:
                    outputDistributionDefinition = "RiskTriang(_DM3_,TODAY,_DP3_)";
                    break;
                case FitLibDistributionID.Trigen:
                    outputDistributionDefinition = "RiskTrigen(_DM3_,TODAY,_DP3_,10,90)";
                    break;
                case FitLibDistributionID.Uniform:
                    outputDistributionDefinition = "RiskUniform(_DM3_,_DP3_)";
                    break;
                case FitLibDistributionID.Weibull:
                    outputDistributionDefinition = "RiskWeibull(2,3,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Vary:
                    outputDistributionDefinition = "RiskVary(TODAY,-10,10,1,5,\"Uniform\")";
                    break;
                case FitLibDistributionID.Bernoulli:
                    outputDistributionDefinition = "RiskBernoulli(.5,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.DoubleTriang:
                    outputDistributionDefinition = "RiskDoubleTriang(_DM3_,TODAY,_DP3_,.4)";
                    break;
                case FitLibDistributionID.ExtValueMin:
                    outputDistributionDefinition = "RiskExtValueMin(TODAY,1)";
                    break;
                case FitLibDistributionID.F:
                    outputDistributionDefinition = "RiskF(3,3,RiskShift(TODAY))";
                    break;
                case FitLibDistributionID.Laplace:
                    outputDistributionDefinition = "RiskLaplace(TODAY,1)";
                    break;
                case FitLibDistributionID.Levy:
                    outputDistributionDefinition = "RiskLevy(TODAY,1)";
                    break;
                default:
                    // Same rule as the numeric switch: any ID missing here throws.
                    throw new RiskExceptionArgumentNotListedInEnumeration("DistributionType", "FitLibDistributionID", p_DistributionType);
            }

            //PAL 1.2 Mod - Date/String Addition
            //Convert dates using the localized US Format to avoid distribution parsing issues related to calendars.
            DateTime currentDateTime = System.DateTime.Now.Date;
            // The tokens are distinct, and no token appears inside another, so the order of these
            // replacements does not change the result. The base is today's date at midnight; _DM4_
            // becomes the date four days earlier.
            outputDistributionDefinition = outputDistributionDefinition.Replace("_DM4_", Galvator.DecisionTools.RiskCustomRuntime.Utilities.ConvertToDateFormat(currentDateTime.AddDays(-4), "G"));
            outputDistributionDefinition = outputDistributionDefinition.Replace("_DP4_", Galvator.DecisionTools.RiskCustomRuntime.Utilities.ConvertToDateFormat(currentDateTime.AddDays(4), "G"));
            outputDistributionDefinition = outputDistributionDefinition.Replace("_DM3_", Galvator.DecisionTools.RiskCustomRuntime.Utilities.ConvertToDateFormat(currentDateTime.AddDays(-3), "G"));
            outputDistributionDefinition = outputDistributionDefinition.Replace("_DP3_", Galvator.DecisionTools.RiskCustomRuntime.Utilities.ConvertToDateFormat(currentDateTime.AddDays(3), "G"));
            outputDistributionDefinition = outputDistributionDefinition.Replace("YESTERDAY", Galvator.DecisionTools.RiskCustomRuntime.Utilities.ConvertToDateFormat(currentDateTime.AddDays(-1), "G"));
            // "YESTERDAY" does not contain "TODAY", so replacing YESTERDAY first and TODAY
            // afterwards cannot corrupt either token.
            outputDistributionDefinition = outputDistributionDefinition.Replace("TODAY", Galvator.DecisionTools.RiskCustomRuntime.Utilities.ConvertToDateFormat(currentDateTime, "G"));
            outputDistributionDefinition = outputDistributionDefinition.Replace("TOMORROW", Galvator.DecisionTools.RiskCustomRuntime.Utilities.ConvertToDateFormat(currentDateTime.AddDays(1), "G"));
            // Three dates three days apart, centred on today and joined with ",";
            // DefaultDistributionDefinition later turns the "," into the list separator.
            string DateTimeXArray = Galvator.DecisionTools.RiskCustomRuntime.Utilities.ConvertToDateFormat(currentDateTime.AddDays(-3), "G") + "," + Galvator.DecisionTools.RiskCustomRuntime.Utilities.ConvertToDateFormat(currentDateTime, "G") + "," + Galvator.DecisionTools.RiskCustomRuntime.Utilities.ConvertToDateFormat(currentDateTime.AddDays(3), "G");
            // Replaced last; the inserted dates hold no tokens, so nothing is left unreplaced.
            outputDistributionDefinition = outputDistributionDefinition.Replace("XARRAY", DateTimeXArray);

            //The follow routine appends the DateMode flag to the generated default guess
            outputDistributionDefinition = outputDistributionDefinition.Remove(outputDistributionDefinition.Length - 1, 1) + ",RiskIsDate(TRUE))";

            // The last character of every template is its closing ")", which is dropped before the
            // flag is appended. For example, "RiskNormal(TODAY,2)" becomes
            // "RiskNormal(<today>,2,RiskIsDate(TRUE))". A caller using this method directly gets
            // this US-format text without the separator localization.
            return outputDistributionDefinition;
        }

        /// <summary>
        /// Sorts the fit results based on the owning distribution utility preference for the fit statistic.
        /// </summary>
        /// <param name="p_FitResults">An array of fit results to sort.</param>
        /// <param name="l_FitStatistic">The user preference for the statistic to use for sorting.</param>
        /// <returns>A sorted array of fit results.</returns>
        /// <remarks> This is a partial sorting routine since it only sorts the array on fits that are valid and has its indeterminate results
        ///        sorted at the end of the list.</remarks>
        internal static RiskFitResult[] SortFitResults(RiskFitResult[] p_FitResults, RiskFitStatistic l_FitStatistic)
        {
            // The input array is copied before the in-place sort, so the caller's array keeps its
            // order; the elements themselves are shared. A null input throws
            // NullReferenceException at Clone.
            RiskFitResult[] l_FitResultsSortedByFitStatistics;
            l_FitResultsSortedByFitStatistics = l_FitResultsSortedByFitStatistics = (RiskFitResult[])p_FitResults.Clone();

            // Based on the data, sort the fit results from the FitDistribution operation by
            // the preferred fit statistic (p_FitStatistic).
            for (int i = l_FitResultsSortedByFitStatistics.Length - 1; i >= 0; i--)
            {
                // Bubble sort: each outer pass walks the pairs up to index i, so the entry that
                // ranks last among the first i+1 ends at i, and the next pass stops one slot
                // earlier.
                for (int j = 1; j <= i; j++)
                {
                    // Adjacent entries swap only when CompareTo returns 1 for the chosen
                    // statistic. Entries for which it returns anything else keep their relative
                    // order, so the sort is stable.
                    if (l_FitResultsSortedByFitStatistics[j - 1].CompareTo(l_FitResultsSortedByFitStatistics[j], l_FitStatistic).Equals((short)1))
                    {
                        RiskFitResult l_temp = l_FitResultsSortedByFitStatistics[j - 1];
                        l_FitResultsSortedByFitStatistics[j - 1] = l_FitResultsSortedByFitStatistics[j];
                        l_FitResultsSortedByFitStatistics[j] = l_temp;
                    }
                }
            }

            // The two counters always add up to the array length, and the split below relies on
            // that.
            int l_indeterminateFitDistributions = 0;
            int l_nonIndeterminateFitDistributions= 0;

            // ValidFit decides which counter each result adds to; the position of that result in
            // the sorted array is not checked.
            foreach (RiskFitResult l_fitResult in l_FitResultsSortedByFitStatistics)
            {
                if (l_fitResult.ValidFit)
                {
                    l_nonIndeterminateFitDistributions++;
                }
                else
                {
                    l_indeterminateFitDistributions++;
                }
            }

            // The two SubArray calls split the sorted array at index N, where N is the number of
            // invalid fits: the arguments are 0,N and N,M, and N+M is the length. With five
            // results of which two are invalid, the split is at index 2.
            RiskFitResult[] l_IndeterminateFitResults = Galvator.DecisionTools.RiskCustomRuntime.Utilities.SubArray(l_FitResultsSortedByFitStatistics, 0, l_indeterminateFitDistributions);
            // The slice after index N comes first and the leading N entries are appended after it.
            // LINQ Union keeps first-seen order and drops entries that the default equality
            // comparer treats as equal. An empty input gives an empty result.
            RiskFitResult[] l_nonIndeterminateFitResults = Galvator.DecisionTools.RiskCustomRuntime.Utilities.SubArray(l_FitResultsSortedByFitStatistics, l_indeterminateFitDistributions, l_nonIndeterminateFitDistributions).Union(l_IndeterminateFitResults).ToArray();

            // The returned array is a new array built by ToArray, not the clone sorted above.
            return l_nonIndeterminateFitResults;
        }

        /// <summary>
        /// Sorts the fit results based on the owning distribution utility preference for the fit statistic.
        /// </summary>
        /// <param name="p_FitResults">A collection of fit results to sort.</param>
        /// <param name="p_FitStatistic">The user preference for the statistic to use for sorting.</param>
        /// <returns>A sorted array of fit results.</returns>
        internal static RiskFitResult[] SortFitResults(RiskFitResults p_FitResults, RiskFitStatistic p_FitStatistic)
        {
            // The collection is copied by index from 0 to Count-1 so the array overload can sort
            // the copy.
            RiskFitResult[] l_RiskFitResultArray = new RiskFitResult[p_FitResults.Count];
            for (int index = 0; index < l_RiskFitResultArray.Length; index++)
            {
                l_RiskFitResultArray[index] = p_FitResults[index];
            }

            // All ordering and the invalid-fit split happen in the array overload.
            return SortFitResults(l_RiskFitResultArray, p_FitStatistic);
        }

        //PAL 1.2 Mod - Adding supported categories.  Continuous, Discrete, etc.
        internal static List<FitLibDistributionID> DefaultDistributionList(PDPDistributionCategory p_DistributionSupportedCategory, bool p_Sorted = true)
        {
            // Filled in ascending numeric ID order, then optionally re-ordered by name.
            List<FitLibDistributionID> outputDistributionList = new List<FitLibDistributionID>() { };

            {
                // IDs 1 to 59 are produced by casting the loop counter, not by walking the enum's
                // declared members.
                for (short i = 1; i <= 59; i++)
                {
                    FitLibDistributionID l_DistributionType = (FitLibDistributionID)i;
                    int discreteCheck;
                    // Any non-zero result from the wrapper counts as discrete; discreteCheck just
                    // folds it to 0 or 1 before the bool test.
                    if (FitLib.PDFDistIsDiscreteWrapper(l_DistributionType) == 0)
                    {
                        discreteCheck = 0;
                    }
                    else
                    {
                        discreteCheck = 1;
                    }
                    bool isDiscreteFlag = discreteCheck != 0;

                    bool includeDistribution;
                    // The category only chooses between continuous and discrete; the experimental
                    // check below still runs for every category.
                    switch (p_DistributionSupportedCategory)
                    {
                        case PDPDistributionCategory.PDPAllDistributions:
                            {
                                includeDistribution = true;
                                break;
                            }
                        case PDPDistributionCategory.PDPContinuousDistributions:
                            {
                                includeDistribution = !isDiscreteFlag;
                                break;
                            }
                        case PDPDistributionCategory.PDPDiscreteDistributions:
                            {
                                includeDistribution = isDiscreteFlag;
                                break;
                            }
                        default:
                            {
                                // Categories outside the three listed here include every ID, the
                                // same as PDPAllDistributions.
                                includeDistribution = true;
                                break;
                            }
                    }

                    //Experimental distributions should not be selectable / supported.
                    if (FitLib.PDFIsExperimentalWrapper(l_DistributionType))
                    {
                        // This overrides the category result, so experimental IDs are dropped even
                        // when all distributions are asked for.
                        includeDistribution = false;
                    }

                    if (includeDistribution)
                    {
                        // Each ID is checked once, so the list holds no duplicates.
                        outputDistributionList.Add(l_DistributionType);
                    }
                }
            }

            if (p_Sorted)
            {
                // Orders by the enum member name using string.CompareTo, which is
                // culture-sensitive, so the order can vary with the current culture.
                outputDistributionList.Sort(delegate (FitLibDistributionID x, FitLibDistributionID y)
                {
                    return x.ToString().CompareTo(y.ToString());
                });
            }

            // With p_Sorted false the list keeps ascending ID order.
            return outputDistributionList;
        }

        /// <summary>
        /// Sets the values for a HTML Dtaetime control
        /// </summary>
        /// <param name="p_TxtControl"> TextBox Control</param>
        /// <param name="p_Value"> Double containing the Value we want to fill data </param> 
        internal static void SetDateFormatToTextBox(System.Web.UI.WebControls.TextBox p_TxtControl, double p_Value)
        {
            //PAL- This function has use the "s" format so the HTML control working when the date has the AM/PM suffix.
            string format = "s";

            // Input goes through a local date-time box. The min, max and step attributes are
            // emitted as HTML attributes.
            p_TxtControl.TextMode = TextBoxMode.DateTimeLocal;
            // NaN leaves the box empty. Other values are OLE Automation dates turned into
            // DateTime; values outside that range make FromOADate throw. The "s" pattern gives
            // yyyy-MM-ddTHH:mm:ss with no AM/PM designator.
            p_TxtControl.Text = double.IsNaN(p_Value) ? "" : DateTime.FromOADate(p_Value).ToString(format);
            // The limits span the full DateTime range, formatted with the same "s" pattern so the
            // browser can read them.
            p_TxtControl.Attributes["min"] = DateTime.MinValue.ToString(format);
            p_TxtControl.Attributes["max"] = DateTime.MaxValue.ToString(format);
            // In HTML, "any" turns off step checking, so any second within the range is accepted.
            p_TxtControl.Attributes["step"] = "any";
        }

        /// <summary>
        /// Sets the values for a HTML Numeric control
        /// </summary>
        /// <param name="p_TxtControl"> TextBox Control</param>
        /// <param name="p_Value"> Double containing the Value we want to fill data </param> 
        internal static void SetNumberFormatToTextBox(System.Web.UI.WebControls.TextBox p_TxtControl, double p_Value, double p_Min = double.MinValue, double p_Max = double.MaxValue, double p_Step = 0.1)
        {
            // A single-line box, not a number box: values and limits are written with the current
            // culture's number format, and a number box takes only "." as the decimal point.
            p_TxtControl.TextMode = TextBoxMode.SingleLine;
            // NaN gives an empty box.
            p_TxtControl.Text = double.IsNaN(p_Value) ? "" : p_Value.ToString();
            // The limits use the same culture formatting as the value. For example, with "," as
            // the decimal separator a step of 0.1 is written as "0,1".
            p_TxtControl.Attributes["min"] = p_Min.ToString();
            p_TxtControl.Attributes["max"] = p_Max.ToString();
            p_TxtControl.Attributes["step"] = p_Step.ToString();
        }

        /// <summary>
        /// Sets the Name for HTML Label control based on distribution ID and argument, could include the symbol based on p_SumbolFormat
        /// </summary>
        /// <param name="p_LblControl">Label Control </param>
        /// <param name="p_DistID">Distribution ID</param>
        /// <param name="p_ArgIndex">Argument Index in the collection</param>
        /// <param name="p_SymbolFormat">True if we want symbol in the name, false if we want a text</param>
        internal static void SetNameFormatToLabel(System.Web.UI.WebControls.Label p_LblControl, string p_PropertyName, FitLibDistributionID p_DistID, short p_ArgIndex, bool p_SymbolFormat, FitLibArgumentDateUsage p_ArgUsage = FitLibArgumentDateUsage.Standard)
        {
            string l_argName = null;
            // A zero return means the library supplied a name for this argument; any other return
            // falls through to the property-name branch.
            if (PDFGetArgNameVBWrapper(p_DistID, p_ArgIndex, p_SymbolFormat, out l_argName) == 0)
            {
                //Contain the special character
                if (l_argName.StartsWith("\\"))
                {
                    string l_nostring;
                    // The text name is fetched again with the symbol flag off and used as the HTML
                    // entity name, so it must be non-empty for Last() to work.
                    PDFGetArgNameVBWrapper(p_DistID, p_ArgIndex, false, out l_nostring);

                    // A trailing digit is kept outside the entity, for example "sigma2" becomes
                    // "&sigma;2". TrimEnd removes every trailing copy of that digit, not only the
                    // last one.
                    if (char.IsDigit(l_nostring.Last()))
                    {
                        // Label.Text is rendered without HTML encoding, so the browser shows the
                        // entity as its symbol.
                        p_LblControl.Text = "&" + l_nostring.TrimEnd(l_nostring.Last()) + ";" + l_nostring.Last().ToString();
                    }
                    else
                    {
                        // A text name such as "alpha" becomes "&alpha;".
                        p_LblControl.Text = "&" + l_nostring + ";";
                    }
                }
                else
                {
                    //PAL 1.2 Mod - Titlecase enforces capitalization for differentiation from the '~' compliment.  We still want to hold the symbol lowercase.
                    string l_nameLabel = l_argName.Length == 1 ? l_argName : CultureInfo.CurrentCulture.TextInfo.ToTitleCase(l_argName);
                    // Entities inside the name are decoded to characters before the text goes into
                    // the label.
                    p_LblControl.Text = HttpContext.Current.Server.HtmlDecode(l_nameLabel);
                }
            }
            else
            {
                // Fallback when the library has no name: table properties are recognized by their
                // "_X" or "_P" suffix.
                if (p_PropertyName.EndsWith("_X"))
                {
                    p_LblControl.Text = "X-Table";
                }
                else if (p_PropertyName.EndsWith("_P"))
                {
                    p_LblControl.Text = "P-Table";
                }
                else
                {
                    double cleanValue;
                    if (double.TryParse(p_PropertyName, out cleanValue))
                    {
                        // Numeric property names are shown as percentages: "0.25" gives 25 times
                        // 100, so it uses P0, while "0.125" gives 12.5, so it uses P2 with two
                        // decimals.
                        p_LblControl.Text = (cleanValue * 100).IsIntegral() ? cleanValue.ToString("P0") : cleanValue.ToString("P2");
                    }
                    else
                    {
                        p_LblControl.Text = p_PropertyName;
                    }
                }
                // Only this fallback path clears the font name.
                p_LblControl.Font.Name = "";
            }

            //PAL 1.2 Mod - Adding distinction between date, time offsets, and normal values to names.
            if ((p_ArgUsage == FitLibArgumentDateUsage.Date) && (!p_PropertyName.EndsWith("_P")))
            {
                // A date argument gets " (Date)" unless it is a probability table, whose values
                // are not dates.
                p_LblControl.Text = p_LblControl.Text + " (Date)";
            }
            else if ((p_ArgUsage == FitLibArgumentDateUsage.Duration))
            {
                // Duration arguments always get " (Days)", whichever branch set the text.
                p_LblControl.Text = p_LblControl.Text + " (Days)";
            }

        }

        /// <summary>
        /// Sets the values for a Local Datetime control
        /// </summary>
        /// <param name="p_Value"> Double containing the Value we want to fill data </param>  
        internal static DateTimePicker SetDateFormatToControl(double p_Value)
        {
            // The picker spans its full supported range. NaN shows the current date and time;
            // otherwise the OLE Automation value is converted, and values outside that range make
            // FromOADate throw. The custom format joins the culture's short date and short time
            // patterns, and the up-down spinner replaces the drop-down calendar.
            DateTimePicker l_dateTimePickerControl = new DateTimePicker()
            {
                MinDate = DateTimePicker.MinimumDateTime,
                MaxDate = DateTimePicker.MaximumDateTime,
                Value = double.IsNaN(p_Value) ? DateTime.Now : DateTime.FromOADate(p_Value),
                Format = DateTimePickerFormat.Custom,
                CustomFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + " " + CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern,
                ShowUpDown = true,
                Dock = DockStyle.Fill
            };
            // A new picker is returned on every call; the caller adds it to a layout.
            return l_dateTimePickerControl;
        }

        /// <summary>
        /// Sets the values for a Local Numeric control
        /// </summary>
        /// <param name="p_Value"> Double containing the Value we want to fill data </param>   
        internal static NumericUpDown SetNumberFormatToControl(double p_Value, decimal p_Min = decimal.MinValue, decimal p_Max = decimal.MaxValue, double p_Step = 0.1)
        {
            // Both step and value are turned into strings with the current culture, so the
            // separator search matches how they are printed.
            var l_decimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            // Decimal places are used only when the step has a fractional part in its string form;
            // an integer step gives 0 decimal places even if the value has decimals.
            var l_setToDecimalPlace = p_Step.ToString().IndexOf(l_decimalSeparator) != -1;

            //PAL- Calculation Separator Position
            var l_stepSeparator = l_setToDecimalPlace ? p_Step.ToString().Substring(p_Step.ToString().IndexOf(l_decimalSeparator)).Length : 0;
            // Each length is measured from the separator to the end and so includes the separator
            // itself. A step of 0.1 gives ".1", length 2, and a value of 1.25 gives ".25", length
            // 3. A value with no separator, including exponent forms such as "1E-05", counts as 0.
            var l_valueSeparator = p_Value.ToString().IndexOf(l_decimalSeparator) != -1 ? p_Value.ToString().Substring(p_Value.ToString().IndexOf(l_decimalSeparator)).Length : 0;

            NumericUpDown l_numericUpDownControl = new NumericUpDown();
            // The bounds are set before any Value, because setting a Value outside the control's
            // current range throws ArgumentOutOfRangeException.
            l_numericUpDownControl.Minimum = p_Min;
            l_numericUpDownControl.Maximum = p_Max;

            //PAL- Need to avoid that the starting value is not within the parameterrs values range
            if (double.IsNaN(p_Value) || ((p_Value > (double)p_Max) || (p_Value < (double)p_Min)))
            {
                // NaN or out-of-range input leaves the box blank instead of assigning Value, which
                // would throw.
                l_numericUpDownControl.Text = "";
            }
            else
            {
                // The check above guarantees the value lies inside the bounds just set.
                l_numericUpDownControl.Value = (decimal)p_Value;
            }

            // The step becomes the spin increment. With the default 0.1 and a value of 2.5,
            // DecimalPlaces is set below to max(2, 2) = 2.
            l_numericUpDownControl.Increment = (decimal)p_Step;

            //PAL- MaxValue must allow complete decimals
            l_numericUpDownControl.DecimalPlaces = l_setToDecimalPlace ? Math.Max(l_stepSeparator, l_valueSeparator) : 0;
            // A new control is created on each call, filling its parent cell.
            l_numericUpDownControl.Dock = DockStyle.Fill;
            return l_numericUpDownControl;
        }

        /// <summary>
        /// Sets the Name for a Label control based on distribution ID and argument, could include the symbol based on p_SumbolFormat
        /// </summary>
        /// <param name="p_DistID">Distribution ID</param>
        /// <param name="p_ArgIndex">Argument Index in the collection</param>
        /// <param name="p_SymbolFormat">True if we want symbol in the name, false if we want a text</param>
        internal static System.Windows.Forms.Label SetNameFormatToLabel(string p_PropertyName, FitLibDistributionID p_DistID, short p_ArgIndex, bool p_SymbolFormat, FitLibArgumentDateUsage p_ArgUsage = FitLibArgumentDateUsage.Standard)
        {
            // The WinForms version follows the same name lookup and fallback as the web version,
            // but returns a new label instead of filling one passed in.
            System.Windows.Forms.Label l_LocalLabelControl = new System.Windows.Forms.Label();
            string l_argName = null;
            // Zero means the library returned a name; otherwise the property-name fallback below
            // runs.
            if (PDFGetArgNameVBWrapper(p_DistID, p_ArgIndex, p_SymbolFormat, out l_argName) == 0)
            {
                //Contain the special character
                if (l_argName.StartsWith("\\"))
                {
                    string l_nostring;
                    // The text name serves as an HTML entity name, so it must be non-empty for
                    // Last() to work.
                    PDFGetArgNameVBWrapper(p_DistID, p_ArgIndex, false, out l_nostring);

                    if (char.IsDigit(l_nostring.Last()))
                    {
                        // A WinForms label cannot render HTML, so the entity is decoded to its
                        // character here. WebUtility.HtmlDecode leaves an unrecognized entity as
                        // literal text. Any trailing digit is appended after decoding, as in the
                        // web version.
                        l_LocalLabelControl.Text = WebUtility.HtmlDecode("&" + l_nostring.TrimEnd(l_nostring.Last()) + ";") + l_nostring.Last().ToString();
                    }
                    else
                    {
                        l_LocalLabelControl.Text = WebUtility.HtmlDecode("&" + l_nostring + ";");
                    }
                }
                else
                {
                    //PAL 1.2 Mod - Titlecase enforces capitalization for differentiation from the '~' compliment.  We still want to hold the symbol lowercase.
                    string l_nameLabelControl = l_argName.Length == 1 ? l_argName : CultureInfo.CurrentCulture.TextInfo.ToTitleCase(l_argName);
                    // No HTML decoding here, unlike the web version, so the name is shown as the
                    // library returned it apart from title casing.
                    l_LocalLabelControl.Text = l_nameLabelControl;
                }
            }
            else
            {
                // Fallback when the library has no name: "_X" and "_P" suffixes mark the X and P
                // tables.
                if (p_PropertyName.EndsWith("_X"))
                {
                    l_LocalLabelControl.Text = "X-Table";
                }
                else if (p_PropertyName.EndsWith("_P"))
                {
                    l_LocalLabelControl.Text = "P-Table";
                }
                else
                {
                    double l_cleanValue;
                    if (double.TryParse(p_PropertyName, out l_cleanValue))
                    {
                        // "0.25" shows as a whole percentage with P0, while "0.125" uses P2.
                        l_LocalLabelControl.Text = (l_cleanValue * 100).IsIntegral() ? l_cleanValue.ToString("P0") : l_cleanValue.ToString("P2");
                    }
                    else
                    {
                        l_LocalLabelControl.Text = p_PropertyName;
                    }
                }
            }

            //PAL 1.2 Mod - Adding distinction between date, time offsets, and normal values to names.
            if ((p_ArgUsage == FitLibArgumentDateUsage.Date) && (!p_PropertyName.EndsWith("_P")))
            {
                // Probability tables are excluded, as in the web version, because their entries
                // are not dates.
                l_LocalLabelControl.Text = l_LocalLabelControl.Text + " (Date)";
            }
            else if ((p_ArgUsage == FitLibArgumentDateUsage.Duration))
            {
                // Duration arguments are marked as counts of days.
                l_LocalLabelControl.Text = l_LocalLabelControl.Text + " (Days)";
            }

            // Anchored left and right so the label stretches with its layout cell.
            l_LocalLabelControl.Anchor = AnchorStyles.Left | AnchorStyles.Right;

            l_LocalLabelControl.TextAlign = ContentAlignment.MiddleLeft;
            // AutoSize lets the label grow to fit a suffixed or decoded name.
            l_LocalLabelControl.AutoSize = true;

            return l_LocalLabelControl;

        }

    }
}
