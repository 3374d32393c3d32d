/*
 * Wraps one natively parsed spreadsheet formula. The constructor parses the text through
 * RSKLIB_Funcs, keeps the native result in a handle freed on Dispose, and unpacks every token's
 * span and type flags from a serialized byte array. Summary flags are computed once from those
 * tokens. The function lists and each function's arguments are built lazily on first read and
 * cached, so later reads return the same objects. Nested Function classes read their text from
 * Formula by token position and reach back to the parent's handle for native argument lookups, and
 * property functions resolve their kind through a name table shared by all instances.
 */
using System;
using System.Collections.Generic;

namespace Galvator.DT.ParseExcelFormula
{
    public sealed class ParsedExcelFormula : IDisposable
    {
        /// <summary>
        /// Owns the native parse result. Every later native query on this formula (AsString,
        /// Function.Arguments) passes it, so it must not be disposed until those are done.
        /// </summary>
        private Native.SafeMemoryHandle safeHandle;
        public readonly String Formula;
        public readonly Token[] Tokens; //representation of the tokens of an excel formula as read in

        //Fast categorical indicators for the formula
        public readonly bool HasFunction;
        /// <summary>
        /// Each of these is true when at least one token carries the named bit or, for the grouping
        /// masks, any bit of the group.
        /// </summary>
        public readonly bool HasRiskFunction;
        public readonly bool HasDistributionFunction;
        public readonly bool HasTimeSeriesFunction;
        public readonly bool HasMakeInputFunction;
        public readonly bool HasRiskOutputFunction;

        //cached lists
        private Function[] functions;
        /// <summary>
        /// Lists for different categories hold separate objects. A risk distribution token gets one
        /// Function in functions, one RiskFunction here and one RiskDistributionFunction in
        /// riskDistributionFunctions, and each object's Index searches only its own list.
        /// </summary>
        private RiskFunction[] riskFunctions;
        private RiskDistributionFunction[] riskDistributionFunctions;
        private RiskTimeSeriesFunction[] riskTimeSeriesFunctions;
        private RiskMakeInputFunction[] riskMakeInputFunctions;

        //construction and destruction
        public ParsedExcelFormula(Native.LibContext libContext, bool formulaIsLocal, String formula)
        {
            // If parsing fails, the native HRESULT surfaces as an exception here, before any
            // handle exists, so nothing is left to free.
            IntPtr parsedHandle = Native.RSKLIB_Funcs.RSK8_ParseExcelFormulaNetH((Native.SafeMemoryHandle)libContext, formulaIsLocal, formula); //private internal free for safeHandle installed here
            safeHandle = new Native.SafeMemoryHandle(parsedHandle, handle => { Native.RSKLIB_Funcs.RSK8_FreeParsedExcelFormulaNet(handle); });
            Formula = formula;
            // Mask -1 is TokenTypes.All. The returned bytes hold a token count followed by Start,
            // End and type flags for each token, in the layout that UnpackTokenArray and the Token
            // constructor read.
            Tokens = UnpackTokenArray(Native.RSKLIB_Funcs.RSK8_GetParsedExcelFormulaTokenPositionsArrayNet(safeHandle, -1, true)); //all tokens, including reference subtokens

            //find categorical indicators
            Token.TokenTypes typesPresent = 0;
            // Example: tokens typed Number (0x2) and RiskDistributionFunction (0x200) give 0x202.
            // HasFunction, HasRiskFunction and HasDistributionFunction become true, and the other
            // three stay false.
            foreach (Token t in Tokens) { typesPresent |= t.Types; }
            // Function and RiskFunction are composite masks, so these two tests pass for any
            // member of their groups. The other four test single bits.
            HasFunction = (typesPresent & Token.TokenTypes.Function) != 0;
            HasRiskFunction = (typesPresent & Token.TokenTypes.RiskFunction) != 0;
            HasDistributionFunction = (typesPresent & Token.TokenTypes.RiskDistributionFunction) != 0;
            HasTimeSeriesFunction = (typesPresent & Token.TokenTypes.RiskTimeSeriesFunction) != 0;
            HasMakeInputFunction = (typesPresent & Token.TokenTypes.RiskMakeInputFunction) != 0;
            HasRiskOutputFunction = (typesPresent & Token.TokenTypes.RiskOutputFunction) != 0;
        }

        /// <summary>
        /// Releases only the native object. Tokens, Formula and lists already built are managed
        /// arrays and stay readable. AsString and the first read of any Function's Arguments go
        /// through safeHandle, so they belong before this call.
        /// </summary>
        public void Dispose()
        {
            safeHandle.Dispose();
        }

        /// <summary>
        /// Built on first read by wrapping each token whose types overlap Function as a plain
        /// Function, in token order. Later reads return the cached array and its same objects,
        /// which Function.Index relies on when it compares by reference.
        /// </summary>
        public Function[] Functions
        {
            get
            {
                if (functions == null)
                {
                    Token[] funcTokens = FilterTokens(Token.TokenTypes.Function);
                    List<Function> fs = new List<Function>();
                    foreach (Token t in funcTokens) { fs.Add(new Function(this, t)); }
                    functions = fs.ToArray();
                }
                return functions;
            }
        }

        /// <summary>
        /// Same lazy pattern as Functions, with mask RiskFunction. Non-risk functions are left out,
        /// and distribution, time-series and make-input tokens appear here as plain RiskFunction
        /// objects.
        /// </summary>
        public RiskFunction[] RiskFunctions
        {
            get
            {
                if (riskFunctions == null)
                {
                    Token[] funcTokens = FilterTokens(Token.TokenTypes.RiskFunction);
                    List<RiskFunction> fs = new List<RiskFunction>();
                    foreach (Token t in funcTokens) { fs.Add(new RiskFunction(this, t)); }
                    riskFunctions = fs.ToArray();
                }
                return riskFunctions;
            }
        }

        public RiskDistributionFunction[] RiskDistributionFunctions
        {
            get
            {
                if (riskDistributionFunctions == null)
                {
                    Token[] funcTokens = FilterTokens(Token.TokenTypes.RiskDistributionFunction);
                    List<RiskDistributionFunction> fs = new List<RiskDistributionFunction>();
                    foreach (Token t in funcTokens) { fs.Add(new RiskDistributionFunction(this, t)); }
                    riskDistributionFunctions = fs.ToArray();
                }
                return riskDistributionFunctions;
            }
        }

        public RiskTimeSeriesFunction[] RiskTimeSeriesFunctions
        {
            get
            {
                if (riskTimeSeriesFunctions == null)
                {
                    Token[] funcTokens = FilterTokens(Token.TokenTypes.RiskTimeSeriesFunction);
                    List<RiskTimeSeriesFunction> fs = new List<RiskTimeSeriesFunction>();
                    foreach (Token t in funcTokens) { fs.Add(new RiskTimeSeriesFunction(this, t)); }
                    riskTimeSeriesFunctions = fs.ToArray();
                }
                return riskTimeSeriesFunctions;
            }
        }

        public RiskMakeInputFunction[] RiskMakeInputFunctions
        {
            get
            {
                if (riskMakeInputFunctions == null)
                {
                    Token[] funcTokens = FilterTokens(Token.TokenTypes.RiskMakeInputFunction);
                    List<RiskMakeInputFunction> fs = new List<RiskMakeInputFunction>();
                    foreach (Token t in funcTokens) { fs.Add(new RiskMakeInputFunction(this, t)); }
                    riskMakeInputFunctions = fs.ToArray();
                }
                return riskMakeInputFunctions;
            }
        }

        // public...
        public Token[] FilterTokens(Token.TokenTypes desiredTypes)
        {
            // A token matches when its type bits overlap the mask in any bit, not all of them:
            // mask Constant keeps a Number token. Order follows Tokens, reference subtokens
            // included. No match gives an empty array, and a token with types 0 never matches,
            // even with All.
            List<Token> ret = new List<Token>();
            foreach (Token t in Tokens)
                if ((t.Types & desiredTypes) != 0) { ret.Add(t); }
            return ret.ToArray();
        }

        public String AsString()
        {
            // Asks the native library to render its parsed object as text. The call passes only
            // the handle, not Formula.
            return Native.RSKLIB_Funcs.RSK8_GetParsedExcelFormulaAsStringNet(safeHandle);
        }

        public static String RemoveNonPdfAffectingPropertyFunctions(Native.LibContext libContext, String cellAddr, bool formulaIsLocal, String formula, out String removedFunctions)
        {
            // Passes the library context in the slot the native signature names parsedFormula, and
            // moves formulaIsLocal after the formula text to match the native parameter order.
            // Both the returned string and removedFunctions come from the native call.
            return Native.RSKLIB_Funcs.RemoveNonPdfAffectingPropertyFunctionsNetH((Native.SafeMemoryHandle)libContext, cellAddr, formula, formulaIsLocal, out removedFunctions);
        }

        /// <summary>The same, for callers that do not need the text of the removed functions.</summary>
        public static String RemoveNonPdfAffectingPropertyFunctions(Native.LibContext libContext, String cellAddr, bool formulaIsLocal, String formula)
        {
            String removedFunctions;
            return RemoveNonPdfAffectingPropertyFunctions(libContext, cellAddr, formulaIsLocal, formula, out removedFunctions);
        }

        //private unpacking functions
        private static Token[] UnpackTokenArray(byte[] data, ref int offset)
        {
            // Reads the count, then that many tokens, each reading its integers through the shared
            // offset. A count of 0 yields an empty array, and a negative count makes the array
            // allocation throw OverflowException.
            int cnt = Native.Serializer.deserialize_int(data, ref offset);
            Token[] ret = new Token[cnt];
            for (int i = 0; i < cnt; i++) { ret[i] = new Token(data, ref offset); }
            return ret;
        }
        private static Token[] UnpackTokenArray(byte[] data)
        {
            // Unpacking starts at the first byte, and any bytes after the last token are ignored.
            int offset = 0;
            return UnpackTokenArray(data, ref offset);
        }
        private String ExtractSubstring(Token token)
        {
            // Token positions are character indices into Formula, with End exclusive. For
            // "=SUM(A1)", a token 1-8 gives Substring(1, 7) = "SUM(A1)". A span past the string's
            // end throws ArgumentOutOfRangeException.
            return Formula.Substring(token.Position.Start, token.Length);
        }

        // classes...
        public sealed class Token
        {
            /// <summary>
            /// Bit flags: a token may carry several at once, and the composite masks below are used
            /// with FilterTokens and the Has flags.
            /// </summary>
            [Flags]
            public enum TokenTypes
            {
                String                      = 0x0001,
                Number                      = 0x0002,
                ExcelConstant               = 0x0004,
                Array                       = 0x0008,
                Reference                   = 0x0010,
                Operator                    = 0x0020,
                Expression                  = 0x0040,
                Null                        = 0x0080,
                NonRiskFunction             = 0x0100, //functions
                RiskDistributionFunction    = 0x0200,
                RiskOutputFunction          = 0x0400,
                RiskPropertyFunction        = 0x0800,
                RiskStatisticFunction       = 0x1000,
                RiskOtherFunction           = 0x2000,
                Date                        = 0x4000,
                RiskTheoStatisticFunction   = 0x8000,
                RiskSixSigmaFunction        = 0x10000,
                RiskResultsGraphFunction    = 0x20000,
                RiskTimeSeriesFunction      = 0x40000,
                RiskProjectFunction         = 0x80000,
                LambdaDefinition            = 0x100000,
                LambdaParameter             = 0x200000,
                RiskMakeInputFunction       = 0x400000,
                // Formula-editing tokens (spaces, unrecognised text, the name of a local function,
                // the parts of a sheet name in a reference); the parser reports them only as
                // reference subtokens or not at all, so masks that name them match nothing else.
                WhiteSpace                  = 0x800000,
                Unknown                     = 0x1000000,
                LocalFunctionName           = 0x2000000,
                Sheet_Name                  = 0x4000000,
                Sheet_DelimitStart          = 0x8000000,
                Sheet_DelimitEnd            = 0x10000000,
                RiskOptimizer               = 0x20000000,
                Percentile                  = 0x40000000,
                /// <summary>
                /// The top bit: 0x80000000 does not fit in int, so it is cast unchecked and equals
                /// int.MinValue.
                /// </summary>
                ArrayFunc                   = unchecked((int)0x80000000),

                /// <summary>
                /// Grouping masks, not token kinds. Constant covers the five literal kinds, Date
                /// included.
                /// </summary>
                Constant = String | Number | ExcelConstant | Array | Date,
                RiskFunction = RiskDistributionFunction | RiskOutputFunction | RiskPropertyFunction | RiskStatisticFunction | RiskOtherFunction 
                | RiskTheoStatisticFunction | RiskResultsGraphFunction | RiskTimeSeriesFunction | RiskMakeInputFunction | RiskSixSigmaFunction | RiskProjectFunction,
                /// <summary>
                /// Function is exactly RiskFunction plus NonRiskFunction, listed bit by bit, so the
                /// two masks must change together when a function kind is added.
                /// </summary>
                Function = NonRiskFunction | RiskDistributionFunction | RiskOutputFunction | RiskPropertyFunction | RiskStatisticFunction | RiskOtherFunction 
                | RiskTheoStatisticFunction | RiskResultsGraphFunction | RiskSixSigmaFunction | RiskProjectFunction
                | RiskTimeSeriesFunction | RiskMakeInputFunction,
                /// <summary>
                /// Every bit set, so All matches any token whose types are non-zero.
                /// </summary>
                All = -1 //all types
            };

            public readonly TokenTypes Types;
            public readonly Pos Position;

            /// <summary>
            /// Empty span 0-0 with no type bits, so such a token matches no FilterTokens mask.
            /// </summary>
            internal Token()
                : this(new Pos(), 0)
            {
            }

            internal Token(Pos pos, TokenTypes types)
            {
                Position = pos;
                Types = types;
            }

            internal Token(byte[] serializedResults, ref int offset)
            {
                // Read order must match the serialized layout: Start, End, then the type flags.
                Position = new Pos(serializedResults, ref offset);
                Types = (TokenTypes)Native.Serializer.deserialize_int(serializedResults, ref offset);
            }

            public int Length
            {
                get
                {
                    return Position.Length;
                }
            }

            public bool Contains(Token other)
            {
                return Position.Contains(other.Position);
            }

            public bool Contains(Pos otherPos)
            {
                return Position.Contains(otherPos);
            }

            public String Asciify()
            {
                return "pos=" + Position.Asciify() + ", tokenTypes=" + Types.ToString();
            }

            public sealed class Pos
            {
                public readonly int Start;
                public readonly int End;

                public Pos()
                    : this(0, 0)
                {

                }

                public Pos(int start, int end)
                {
                    Start = start;
                    End = end;
                }

                internal Pos(byte[] serializedResults, ref int offset)
                {
                    Start = Native.Serializer.deserialize_int(serializedResults, ref offset);
                    End = Native.Serializer.deserialize_int(serializedResults, ref offset);
                }

                public int Length
                {
                    get
                    {
                        return End - Start;
                    }
                }

                public bool Contains(Pos other)
                {
                    // Strict containment: other must lie inside this span and share at most one
                    // endpoint, so a span never contains itself. With this span 2-10, the spans
                    // 2-5 and 3-10 are contained, while 2-10 and 3-12 are not.
                    return (Start < other.Start && End >= other.End) || (Start <= other.Start && End > other.End);
                }

                public String Asciify()
                {
                    return Start.ToString() + "-" + End.ToString();
                }

                internal ulong HashValue
                {
                    get
                    {
                        // Packs Start into the high 32 bits and Length into the low bits. Start 3,
                        // End 8 gives (3 << 32) + 5 = 12884901893.
                        return ((ulong)Start << 32) + (ulong)Length;
                    }
                }


            }

        }; // class Token


        public class Function
        {
            /// <summary>
            /// Back-reference used to read text from Formula, reach the native handle, and find
            /// this object's Index.
            /// </summary>
            protected readonly ParsedExcelFormula pef; //parent class
            protected readonly Token functionToken;
            private Argument[] arguments;
            /// <summary>
            /// Cached on the first read that finds a '('. It stays null when the text has no '('
            /// and is then recomputed on each read.
            /// </summary>
            private String name;

            internal Function(ParsedExcelFormula pef, Token functionToken)
            {
                this.pef = pef;
                this.functionToken = functionToken;
            }

            public Token Token
            {
                get
                {
                    return functionToken;
                }
            }

            public String Name
            {
                get
                {
                    if (name == null)
                    {
                        String functionText = pef.ExtractSubstring(functionToken); //text of function including arguments in parentheses
                        // Name is the text before the first '(': "SUM(A1,2)" gives "SUM".
                        int parenIdx = functionText.IndexOf('(');
                        if (parenIdx != -1) { name = functionText.Substring(0, parenIdx); }
                    }
                    return name;
                }
            }

            public Argument[] Arguments
            {
                get
                {
                    if (arguments == null)
                    {
                        // The native side finds the function by its start position in the formula.
                        // Mask -1 requests every argument type, and the bytes use the same
                        // count-then-tokens layout as Tokens.
                        Token[] argumentTokens = UnpackTokenArray(Native.RSKLIB_Funcs.RSK8_GetParsedExcelFormulaFunctionArgumentPositionsArrayNet(pef.safeHandle, this.functionToken.Position.Start, -1)); 
                        arguments = new Argument[argumentTokens.Length];
                        // Writing through the Arguments property re-enters this getter, which now
                        // sees the array assigned above and returns it, so each element lands in
                        // the cached array.
                        for (int i = 0; i < argumentTokens.Length; i++) { Arguments[i] = new Argument(this, argumentTokens[i]); }
                    }
                    return arguments;
                }
            }

            public String Text
            {
                get
                {
                    return pef.ExtractSubstring(this.functionToken);
                }
            }

            public virtual int Index
            {
                get
                {
                    int index = -1;
                    Function[] all = pef.Functions;
                    // Searches pef.Functions by reference, so Index is this object's position
                    // among all functions and -1 for an object not taken from that list. With a
                    // non-risk function followed by a distribution function, the latter's Function
                    // object has Index 1, while its RiskDistributionFunction object, searched by
                    // its override, has Index 0.
                    for (int i = 0; i < all.Length && index == -1; i++) { if (all[i] == this) { index = i; } }
                    return index;
                }
            }

            public virtual String Asciify()
            {
                // ToString is not overridden in these classes, so the string starts with the
                // runtime type name.
                return ToString() + " = " + Name + ", Index = " + Index.ToString();
            }

            public sealed class Argument
            {
                private readonly Function function; //parent class
                public readonly Token Token;

                internal Argument(Function function, Token token)
                {
                    this.function = function;
                    this.Token = token;
                }

                public String Text
                {
                    get
                    {
                        return function.pef.ExtractSubstring(this.Token);
                    }
                }

            }; // class Argument

        }; // class Function

        public class RiskFunction : Function
        {
            private RiskPropertyFunction[] propertyFunctions; // cached list of property function arguments

            internal RiskFunction(ParsedExcelFormula pef, Token functionToken)
                : base(pef, functionToken)
            {
            }

            /// <summary>
            /// Builds the cached list once. PropertyFunctions and PropertyFunctionInstances both
            /// call it before reading propertyFunctions.
            /// </summary>
            private void MakePropertyFunctionsList()
            {
                if (propertyFunctions == null)
                {
                    List<RiskPropertyFunction> rpfs = new List<RiskPropertyFunction>();
                    Argument[] args = this.Arguments;
                    for (int i = 0; i < args.Length; i++)
                    {
                        // Every argument is scanned, and i is its position among all arguments,
                        // kept as ArgumentIndexInRiskFunction. With a number in slot 0 and a
                        // property function in slot 1, the property function records 1.
                        if ((args[i].Token.Types & Token.TokenTypes.RiskPropertyFunction) != 0) { rpfs.Add(new RiskPropertyFunction(pef, i, args[i].Token)); }
                    }
                    propertyFunctions = rpfs.ToArray();
                }
            }

            public RiskPropertyFunction[] PropertyFunctions
            {
                get
                {
                    MakePropertyFunctionsList();
                    return propertyFunctions;
                }
            }

            /// <summary>
            /// Returns matches in argument order, or an empty array when there are none. Each call
            /// builds a new array.
            /// </summary>
            public RiskPropertyFunction[] PropertyFunctionInstances(RiskPropertyFunction.PropertyFunctionType Type)
            {
                MakePropertyFunctionsList();
                List<RiskPropertyFunction> ret = new List<RiskPropertyFunction>();
                foreach (RiskPropertyFunction s in propertyFunctions) { if (s.Type == Type) { ret.Add(s); } }
                return ret.ToArray();
            }

            public bool HasPropertyFunction(RiskPropertyFunction.PropertyFunctionType Type)
            {
                bool hasPf = false;
                RiskPropertyFunction[] pfs = this.PropertyFunctions;
                // The test runs before each assignment, so the loop stops right after the first
                // match. With property functions [Lock, Fit] and Type Fit, i=0 sets false, i=1
                // sets true, and the check at i=2 ends the loop. No property functions gives
                // false.
                for (int i = 0; i < pfs.Length && !hasPf; hasPf = pfs[i].Type == Type, i++) { }
                return hasPf;
            }

            public override int Index
            {
                get
                {
                    int index = -1;
                    RiskFunction[] all = pef.RiskFunctions;
                    for (int i = 0; i < all.Length && index == -1; i++) { if (all[i] == this) { index = i; } }
                    return index;
                }
            }
        }; // class RiskFunction

        public class RiskDistributionFunction : RiskFunction
        {
            internal RiskDistributionFunction(ParsedExcelFormula pef, Token functionToken)
                : base(pef, functionToken)
            {
            }

            public bool HasCorrelation
            {
                get
                {
                    bool hasCorrelation = false;
                    RiskPropertyFunction[] pfs = this.PropertyFunctions;
                    // Same early-stop loop as HasPropertyFunction, testing IsCorrelation, so any
                    // of the five correlation kinds counts. Copula is tested separately by
                    // HasCopula.
                    for (int i = 0; i < pfs.Length && !hasCorrelation; hasCorrelation = pfs[i].IsCorrelation, i++) { }
                    return hasCorrelation;
                }
            }

            public bool HasCopula
            {
                get
                {
                    return HasPropertyFunction(RiskPropertyFunction.PropertyFunctionType.Copula);
                }
            }

            public bool HasCorrelationOrCopula
            {
                get
                {
                    return (HasCorrelation || HasCopula);
                }
            }

            public override int Index
            {
                get
                {
                    int index = -1;
                    RiskDistributionFunction[] all = pef.RiskDistributionFunctions;
                    for (int i = 0; i < all.Length && index == -1; i++) { if (all[i] == this) { index = i; } }
                    return index;
                }
            }

            /// <summary>True when the distribution carries a RiskFit property function (it is linked to a fit).</summary>
            public bool InputIsRiskFitDistribution()
            {
                return HasPropertyFunction(RiskPropertyFunction.PropertyFunctionType.Fit);
            }
        }; // class RiskDistributionFunction


        public class RiskMakeInputFunction : RiskFunction
        {
            internal RiskMakeInputFunction(ParsedExcelFormula pef, Token functionToken)
                : base(pef, functionToken)
            {
            }

            /// <summary>
            /// Array.IndexOf uses default equality, which for these classes is reference identity,
            /// so this gives the same result as the loops in the other Index overrides.
            /// </summary>
            public override int Index => Array.IndexOf(pef.RiskMakeInputFunctions, this);
        }; // class RiskMakeInputFunction

        public class RiskTimeSeriesFunction : RiskFunction
        {
            internal RiskTimeSeriesFunction(ParsedExcelFormula pef, Token functionToken)
                : base(pef, functionToken)
            {
            }

            public bool HasCorrelation
            {
                get
                {
                    bool hasCorrelation = false;
                    RiskPropertyFunction[] pfs = this.PropertyFunctions;
                    for (int i = 0; i < pfs.Length && !hasCorrelation; hasCorrelation = pfs[i].IsCorrelation, i++) { }
                    return hasCorrelation;
                }
            }

            public bool HasCopula
            {
                get
                {
                    return HasPropertyFunction(RiskPropertyFunction.PropertyFunctionType.Copula);
                }
            }


            public bool HasCorrelationOrCopula
            {
                get
                {
                    return (HasCorrelation || HasCopula);
                }
            }
            public override int Index
            {
                get
                {
                    int index = -1;
                    RiskTimeSeriesFunction[] all = pef.RiskTimeSeriesFunctions;
                    for (int i = 0; i < all.Length && index == -1; i++) { if (all[i] == this) { index = i; } }
                    return index;
                }
            }
        }; // class RiskTimeSeriesFunction

        public class RiskPropertyFunction : RiskFunction
        {
            /// <summary>
            /// Type builds its name table by asking the native library for the name at each index
            /// from 0 up to END_SENTINEL. Inserting or reordering members therefore shifts every
            /// mapping after them.
            /// </summary>
            public enum PropertyFunctionType
            {
                Name, //must match native index order, so don't sort

                Collect,
                Shift,
                Truncate,
                Lock,
                Fit,

                Corrmat,
                Indepc,
                Depc,
                Indep,
                Dep,

                Stress,
                Category,
                Static,
                OmitIter,
                Units,

                Seed,
                SixSigma,
                Library,
                Convergence,
                IsDiscrete,

                TruncateP,
                IsDate,
                TsTransform,
                TsIntegrate,
                TsSeasonality,

                TsSync,
                Copula,
                EventMitigate,
                Info,
                ReturnDistDef,

                Truncate2,
                JPVarDef,
                SraPercentComplete,
                /// <summary>
                /// Count of real members, also used as the "not yet resolved" value of type.
                /// </summary>
                END_SENTINEL

            }; //enum PropertyFunctionType

            /// <summary>
            /// Shared by every property function of every formula and filled once, on the first
            /// Type read anywhere. Keys are lowercased native names.
            /// </summary>
            private static Dictionary<String, PropertyFunctionType> nameToType;

            public readonly int ArgumentIndexInRiskFunction;
            private PropertyFunctionType type = PropertyFunctionType.END_SENTINEL;

            internal RiskPropertyFunction(ParsedExcelFormula pef, int argumentIndexInRiskFunction, Token functionToken)
                : base(pef, functionToken)
            {
                this.ArgumentIndexInRiskFunction = argumentIndexInRiskFunction;
            }

            public PropertyFunctionType Type
            {
                get
                {
                    if (type == PropertyFunctionType.END_SENTINEL)
                    {
                        if (nameToType == null)
                        {
                            nameToType = new Dictionary<String, PropertyFunctionType>();
                            // Covers indices 0 to END_SENTINEL - 1. If two indices return the same
                            // lowercased name, the later index wins the key.
                            for (int i = 0; i < (int)PropertyFunctionType.END_SENTINEL; i++) 
                            { 
                                nameToType[Native.RSKLIB_Funcs.RSK8_GetRiskPropertyFunctionNameFromIndexNet(i).ToLower()] = (PropertyFunctionType)i; 
                            }
                        }
                        // Looks up the lowercased Name, so letter case in the formula does not
                        // matter. A name absent from the table throws KeyNotFoundException, and a
                        // null Name throws NullReferenceException.
                        type = nameToType[this.Name.ToLower()];
                    }
                    return type;
                }
            }

            public bool IsCorrelation
            {
                get
                {
                    // Each comparison reads Type again, which is cached after its first
                    // resolution.
                    return (Type == PropertyFunctionType.Corrmat || Type == PropertyFunctionType.Indepc || Type == PropertyFunctionType.Depc || Type == PropertyFunctionType.Indep || Type == PropertyFunctionType.Dep);
                }
            }

            public bool IsCopula
            {
                get
                {
                    return (Type == PropertyFunctionType.Copula);
                }
            }

            public bool IsCorrelationOrCopula
            {
                get
                {
                    return (IsCorrelation || IsCopula);
                }
            }

            public override String Asciify()
            {
                // Prints the numeric enum value, which is the native index of the kind.
                return "Type = " + ((int)Type).ToString() + ", argumentIndexInRiskFunction = " + ArgumentIndexInRiskFunction.ToString();
            }

        }; // class RiskPropertyFunction



    } // class ParsedExcelFormula
} // namespace Galvator.DT.ParseExcelFormula
