/*
 * Declares a hidden COM interface for a distribution object implemented outside the runtime. No
 * InterfaceType attribute is given, so the interface is dual, and the runtime binds each
 * InternalCall member to a vtable slot in declaration order. Members must therefore keep this
 * order, and none may be inserted or removed. Read-only values appear as properties, while
 * read/write or indexed values are split into get_/set_ methods that share one DispId and together
 * form a single COM property. Every ref argument is marshaled in and out, so callers must pass
 * variables and may see them changed.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
	/// <summary>
	/// Generic RDK distribution interface, i.e. without parameters
	/// </summary>
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[Guid("9A5B23C7-6CA7-11D5-92DE-000102610604")]
	public interface RDKDistribution___v0
	{
		[DispId(1745027086)]
		int Handle {[MethodImpl(MethodImplOptions.InternalCall), DispId(1745027086)]get;
		}

		[DispId(1745027085)]
		RDKStatistics Statistics {[MethodImpl(MethodImplOptions.InternalCall), DispId(1745027085)]get;
		}

		[DispId(1745027084)]
		string DistName {[MethodImpl(MethodImplOptions.InternalCall), DispId(1745027084)]
			[return:MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(1745027083)]
		short ArgCount {[MethodImpl(MethodImplOptions.InternalCall), DispId(1745027083)]
			get;
		}

		/// <summary>
		/// ArgIndex selects which argument's name is returned. SymbolFormat may be omitted, in
		/// which case false is passed.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027082)]
		[return:MarshalAs(UnmanagedType.BStr)]
		string get_ArgName([In, Out]ref short ArgIndex, [In, Out, Optional, DefaultParameterValue(false)]ref bool SymbolFormat);

		/// <summary>
		/// Together with set_Arg, this forms one indexed read/write COM property under a shared
		/// DispId, and ArgIndex chooses which argument is read or written.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027081)]
		double get_Arg([In, Out]ref short ArgIndex);
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027081)]
		void set_Arg([In, Out]ref short ArgIndex, [In, Out]ref double p1);
		
		/// <summary>
		/// get_DistType and set_DistType share one DispId and form a single read/write property
		/// typed by RDKDistributionType.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027080)]
		RDKDistributionType get_DistType();
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027080)]
		void set_DistType([In, Out] ref RDKDistributionType p0);

		[DispId(1745027079)]
		bool IsDiscrete {[MethodImpl(MethodImplOptions.InternalCall), DispId(1745027079)]get;
		}

		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027078)]
		double get_ShiftFactor();
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027078)]
		void set_ShiftFactor([In, Out]ref double p0);

		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027077)]
		double get_TruncMin();
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027077)]
		void set_TruncMin([In, Out]ref double p0);

		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027076)]
		double get_TruncMax();
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027076)]
		void set_TruncMax([In, Out]ref double p0);
		
		/// <summary>
		/// The result is marshaled from a VARIANT, so its runtime type depends on what the COM
		/// object puts in it.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(1610809363)]
		[return:MarshalAs(UnmanagedType.Struct)]
		object UsesTable([In, Out]ref short xOrP);

		/// <summary>
		/// valArray is passed by reference as a SAFEARRAY of doubles, so the callee can replace the
		/// array that the caller's variable refers to.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(1610809364)]
		void SetValueTable([In, Out]ref short xOrP, [In, Out]ref double[] valArray);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(1610809365)]
		short GetValueTable([In, Out]ref short xOrP, [In, Out]ref double[] valArray);
		
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027075)]
		double get_PToX([In, Out]ref double p);

		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027074)]
		double get_XToP([In, Out]ref double X);

		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027073)]
		double get_XToY([In, Out]ref double X);

		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027072)]
		[return:MarshalAs(UnmanagedType.BStr)]
		string get_RiskFunction();
		
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027072)]
		void set_RiskFunction([In, Out, MarshalAs(UnmanagedType.BStr)]ref string p0);
		
		/// <summary>
		/// distToCopy crosses the boundary as an IDispatch pointer, and the copy comes back wrapped
		/// in a VARIANT.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(1610809366)]
		[return:MarshalAs(UnmanagedType.Struct)]
		object Copy([In, Out, MarshalAs(UnmanagedType.IDispatch)]ref object distToCopy);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(1610809367)]
		void Default([In, Out]ref RDKDistributionType DistType);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(1610809368)]
		double Sample();
		
		/// <summary>
		/// overlays travels by reference as a SAFEARRAY of VARIANTs, and the returned object is an
		/// IDispatch pointer.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(1610809369)]
		[return:MarshalAs(UnmanagedType.IDispatch)]
		object Graph([In, Out] ref RDKDistributionCurveType CurveType, [In, Out]ref object[] overlays);

		/// <summary>
		/// Here the setter precedes its getter, unlike most pairs above, and because declaration
		/// order fixes vtable slots, swapping these two would route calls to the wrong slot.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027099)]
		void set_GraphDefaults([In, Out, MarshalAs(UnmanagedType.Interface)] ref RDKGraphDefaults p0);
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027099)]
		[return:MarshalAs(UnmanagedType.Interface)]
		RDKGraphDefaults get_GraphDefaults();

		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027098)]
		void set_ArrayBaseOption([In, Out] ref short p0);
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1745027098)]
		short get_ArrayBaseOption();
	}
}
