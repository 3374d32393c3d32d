using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.EdkPia
{
   /// <summary>
   ///<para>A collection of all project subproblems in the EDK.</para>
   /// </summary>
   [Guid("C48A2658-9B80-45FA-84FF-040752D29F40")]
   [TypeLibType(4304)]
   [DefaultMember("Item")]
   [ComImport]
   public interface _EDKProjectSubproblems : System.Collections.IEnumerable
   {
      /// <summary>
      ///<para>Use the <c>Count</c> property to get the number of project subproblems in this project subproblems collection.</para>
      /// </summary>
      /// <returns>The number of project subproblems in this project subproblems collection.</returns>
      [DispId(1610809347)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      int Count();
      /// <summary>
      ///<para>Use this method to remove a project subproblem from the project subproblems collection.</para>
      /// </summary>
      /// <param name="IndexOrName">The item index or name. Use an <b>Integer</b> value to specify the index of the project subproblem 
      /// that is to be removed from this collection. Index <b>1</b> refers to the first project subproblem in the collection, 
      /// index <b>2</b> refers to the second project subproblem, and so forth. Alternatively, use a <b>String</b> value to specify 
      /// the name of the project subproblem that is to be removed from this collection.</param>
      [DispId(1610809348)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Remove([In][MarshalAs(UnmanagedType.Struct)] object IndexOrName);
      /// <summary>
      ///<para>Use this method to delete all project subproblems from the project subproblems collection.</para>
      /// </summary>
      [DispId(1610809349)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Clear();
      /// <summary>
      ///<para>Use this method to check all project subproblems in the project subproblems collection for consistency.</para>
      /// </summary>
      /// <param name="ErrorReport">If the method returns <b>False</b>, then something is wrong with the project subproblem collection, and this provides an error report.</param>
      /// <returns><b>True</b> indicates that all project subproblems and the project subproblem collection are consistent; <b>False</b> indicates otherwise.</returns>
      [DispId(1610809350)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      bool Check([In][Out][MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
      /// <summary>
      ///<para>Use the <c>Item</c> property to get the project subproblem from the project subproblems collection that is associated with the specified index or name.</para>
      /// </summary>
      /// <param name="IndexOrName">The item index or name. Use an <b>Integer</b> value to specify the index of the project subproblem 
      /// that is to be returned. Index <b>1</b> refers to the first project subproblem in the collection, index <b>2</b> refers 
      /// to the second project subproblem, and so forth. Alternatively, use a <b>String</b> value to specify the name of the 
      /// project subproblem.</param>
      /// <returns>The project subproblem associated with the specified index or name.</returns>
      [DispId(0)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKProjectSubproblem Item([In][Optional][DefaultParameterValue((short)1)][MarshalAs(UnmanagedType.Struct)] object IndexOrName);
      /// <summary>
      /// DispId -4 is the standard COM id for the new-enumerator member, so foreach over this
      /// collection goes through this method. TypeLibFunc(64) marks it hidden in the type library.
      /// The custom marshaler wraps the returned COM enumerator as a .NET IEnumerator. 'new' hides
      /// the inherited IEnumerable.GetEnumerator so that this COM slot is the one called.
      /// </summary>
      [DispId(-4)][TypeLibFunc(64)][MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
      new System.Collections.IEnumerator GetEnumerator();
      /// <summary>
      ///<para>Use this method to add a new project subproblem to the project subproblems collection.</para>
      /// </summary>
      /// <param name="Name">The name of the new project subproblem.</param>
      /// <returns>The newly created project subproblem.</returns>
      [DispId(1610809356)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKProjectSubproblem Add([In][Optional][MarshalAs(UnmanagedType.BStr)] string Name);
   }

   /// <summary>
   ///<para>A recipe subproblem in the EDK. This class provides methods to add and remove hard constraints or soft constraints to this subproblem, to remove all constraints, and to check this subproblem for consistency.</para>
   /// </summary>
   [Guid("4F034FE4-95BC-441A-AA65-E0EE09286333")]
   [TypeLibType(4304)]
   [ComImport]
   public interface _EDKRecipeSubproblem
   {
      /// <summary>
      /// <para>Placeholders for interface slots that this type does not expose. Do not call them.</para>
      /// </summary>
      void ReservedSlot1();
      /// <summary>
      /// These placeholders keep Check at its vtable position. ComImport interfaces that are not
      /// pure IDispatch are called by slot order, not by name. Removing, reordering or adding a
      /// placeholder would shift Check onto a different native entry.
      /// </summary>
      void ReservedSlot2();
      /// <summary>
      /// This is the third and last placeholder before Check. The count of three must match the
      /// slots that come before Check in the native interface.
      /// </summary>
      void ReservedSlot3();
      /// <summary>
      ///<para>Use this method to check a recipe subproblem for consistency.</para>
      /// </summary>
      /// <param name="ErrorReport">If the method returns <b>False</b>, then the recipe subproblem is inconsistent in some way, and this provides an error report.</param>
      /// <returns><b>True</b> indicates that the recipe subproblem is consistent; <b>False</b> indicates otherwise.</returns>
      [DispId(1610809359)][MethodImpl(MethodImplOptions.InternalCall)]
      bool Check([In][Out][MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
   }

   /// <summary>
   ///<para>A collection of all recipe subproblems in the EDK.</para>
   /// </summary>
   [Guid("1446E5E3-44E1-4058-A5BA-CEE2DE41DFDD")]
   [TypeLibType(4304)]
   [DefaultMember("Item")]
   [ComImport]
   public interface _EDKRecipeSubproblems : System.Collections.IEnumerable
   {
      /// <summary>
      ///<para>Use the <c>Count</c> property to get the number of recipe subproblems in this recipe subproblems collection.</para>
      /// </summary>
      /// <returns>The number of recipe subproblems in this recipe subproblems collection.</returns>
      [DispId(1610809347)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      int Count();
      /// <summary> 
      ///<para>Use this method to remove a recipe subproblem from the recipe subproblems collection.</para>
      /// </summary>
      /// <param name="IndexOrName">The item index or name. Use an 
      /// <b>Integer</b> value to specify the index of the recipe subproblem that is to be removed
      ///  from this collection. Index 
      /// <b>1</b>  refers to 
      /// the first recipe subproblem in the collection, index <b>2</b>  refers to the second 
      /// recipe subproblem, and so forth. Alternatively, use a <b>String</b>  value to specify 
      /// the name of the recipe subproblem that is to be removed. Use the <c>Add</c> method to assign a name to a recipe subproblem.</param>
      [DispId(1610809348)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Remove([In][MarshalAs(UnmanagedType.Struct)] object IndexOrName);
      /// <summary>
      ///<para>Use this method to delete all recipe subproblems from the recipe subproblems collection.</para>
      /// </summary>
      [DispId(1610809349)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Clear();
      /// <summary>
      ///<para>Use this method to check all recipe subproblems in the recipe subproblems collection for consistency. You should call this method after you create or modify subproblems.</para>
      /// </summary>
      /// <param name="ErrorReport">If the method returns <b>False</b>, then something is wrong with the recipe subproblem collection, and this provides an error report.</param>
      /// <returns><b>True</b> indicates that all recipe subproblems and the recipe subproblem collection are consistent: <b>False</b> indicates otherwise.</returns>
      [DispId(1610809350)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      bool Check([In][Out][MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
      /// <summary>
      ///<para>Use the <c>Item</c> property to get the recipe subproblem from the recipe subproblems collection that is associated with the specified index or name.</para>
      /// </summary>
      /// <param name="IndexOrName">The item index or name. Use an <b>Integer</b> 
      /// value to specify the index of the recipe subproblem that is to be returned from this 
      /// collection. Index <b>1</b>  refers 
      /// to the first recipe subproblem in the collection, index <b>2</b>  refers to the 
      /// second recipe subproblem, and so forth. Alternatively, use a <b>String</b>  value 
      /// to specify the name of the recipe subproblem that is to be returned from this collection. 
      /// Use the <c>Add</c> method to assign a name to a recipe subproblem.</param>
      /// <returns>The recipe subproblem associated with the specified index or name.</returns>
      [DispId(0)][MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKRecipeSubproblem Item([In][Optional][DefaultParameterValue((short)1)][MarshalAs(UnmanagedType.Struct)] object IndexOrName);
      /// <summary>
      /// DispId -4 is the standard COM id for the new-enumerator member, so foreach over recipe
      /// subproblems calls this method. TypeLibFunc(64) hides it in the type library. The marshaler
      /// adapts the COM enumerator to IEnumerator, and 'new' replaces the IEnumerable member with
      /// this slot.
      /// </summary>
      [DispId(-4)][TypeLibFunc(64)][MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
      new System.Collections.IEnumerator GetEnumerator();
      /// <summary>
      ///<para>Use this method to add a new recipe subproblem to the recipe subproblems collection.</para>
      /// </summary>
      /// <param name="Name">The name of the new recipe subproblem.</param>
      /// <returns>The newly created recipe subproblem.</returns>
      [DispId(1610809356)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKRecipeSubproblem Add([In][Optional][MarshalAs(UnmanagedType.BStr)] string Name);
   }

   /// <summary>
   ///<para>A schedule constraint in the EDK. The schedule constraint constrains the relative placement of two schedule tasks in the instance being modeled, or the placement of a schedule task relative to a specified time block.</para>
   /// </summary>
   [Guid("6205BFAA-CB9A-49AC-83B0-F9296B02D883")]
   [TypeLibType(4304)]
   [ComImport]
   public interface _EDKScheduleConstraint
   {
      /// <summary>
      /// <para>Placeholders for interface slots that this type does not expose. Do not call them.</para>
      /// </summary>
      void ReservedSlot1();
      /// <summary>
      /// These placeholders hold the vtable slots ahead of Check. Calls on this dual interface bind
      /// by declaration order, so Check must stay behind exactly these three entries.
      /// </summary>
      void ReservedSlot2();
      /// <summary>
      /// This is the third placeholder. Adding or dropping one moves Check to a neighbouring native
      /// slot.
      /// </summary>
      void ReservedSlot3();
      /// <summary>
      ///<para>Use this method to check the schedule constraint for consistency. A recipe Solver uses the information in this schedule constraint while it attempts to solve a recipe problem.</para>
      /// </summary>
      /// <param name="ErrorReport">If the method returns <b>False</b>, then something is wrong with the schedule constraint,
      /// and this provides an error report.</param>
      /// <returns><b>True</b> indicates no problems; <b>False</b> indicates otherwise.</returns>
      [DispId(1610809356)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      bool Check([In][Out][MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
   }

   /// <summary>
   ///<para>A collection of all schedule constraints in the EDK.</para>
   /// </summary>
   [Guid("469469D5-D99B-442D-A90B-E708DD5BE3D9")]
   [TypeLibType(4304)]
   [DefaultMember("Item")]
   [ComImport]
   public interface _EDKScheduleConstraints : System.Collections.IEnumerable
   {
      /// <summary>
      /// This adds a constraint that ties a single schedule task to a time block, instead of to a
      /// second task as AddRelationalConstraint does. TimeBlockID is declared as object and is
      /// marshaled as a VARIANT, so its type is checked only by the COM side. NameOfConstraint is
      /// optional; when it is omitted the argument is sent as missing.
      /// </summary>
      [DispId(1610809348)][MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKScheduleConstraint AddTimeBlockConstraint([In][MarshalAs(UnmanagedType.BStr)] string NameOfScheduleTask1, [In] EDKScheduleConstraintType ConstraintType, [In][MarshalAs(UnmanagedType.Struct)] object TimeBlockID, [In][Optional][MarshalAs(UnmanagedType.BStr)] string NameOfConstraint);
      /// <summary>
      ///<para>Use this method to add a new <c>EDKScheduleConstraint</c> object with <c>ConstraintType</c> equal to either <font color="#800000"><b><c>edkRelationalConstraintTypeLEQ</c></b></font> or <font color="#800000"><b><c>edkRelationalConstraintTypeGEQ</c></b></font> to the schedule constraints collection.</para> <para>You must specify the name(s) of the schedule task(s) that are constrained and the relative placement of the schedule tasks.</para>
      /// </summary>
      /// <param name="NameOfScheduleTask1">The name(s) of the schedule task(s) that are constrained.</param>
      /// <param name="ConstraintType">Use the <c>edkRelationalConstraintTypeLEQ</c> contant to constrain 
      /// the second schedule task to finish prior to the starting time of the first one.  Use the 
      /// <c>edkRelationalConstraintTypeGEQ</c> constant to constrain the second schedule task to 
      /// start after the first one is finished.</param>
      /// <param name="NameOfScheduleTask2">The name(s) of the schedule task(s) that are constrained.</param>
      /// <param name="NameOfConstraint">Optional. The name you want to assign to the new schedule constraint. If omitted, a unique name is automatically generated for this constraint.</param>
      /// <returns>The newly created <c>EDKScheduleConstraint</c> object.</returns>
      [DispId(1610809349)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKScheduleConstraint AddRelationalConstraint([In][MarshalAs(UnmanagedType.BStr)] string NameOfScheduleTask1, [In] EDKScheduleConstraintType ConstraintType, [In][MarshalAs(UnmanagedType.BStr)] string NameOfScheduleTask2, [In][Optional][MarshalAs(UnmanagedType.BStr)] string NameOfConstraint);
      /// <summary>
      ///<para>Use this method to return the number of schedule constraints in the schedule constraints collection.</para>
      /// </summary>
      /// <returns>The number of schedule constraints in the schedule constraints collection.</returns>
      [DispId(1610809350)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      int Count();
      /// <summary>
      ///<para>Use the <c>Item</c> property to return the schedule constraint from the schedule constraints collection that has the specified index or name.</para>
      /// </summary>
      /// <param name="IndexOrName">The item index or name. Use an <b>Integer</b> value to specify the index of the EDK schedule constraint that is 
      /// to be returned. Index <b>1</b> refers to the first EDK schedule constraint in 
      /// the collection, index <b>2</b> refers to the second EDK schedule constraint, and 
      /// so forth. Alternatively, use a <b>String</b> value to specify the name of the 
      /// EDK schedule constraint.</param>
      /// <returns>The schedule constraint from the schedule constraints collection that has the specified index or name.</returns>
      [DispId(0)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKScheduleConstraint Item([In][Optional][DefaultParameterValue((short)1)][MarshalAs(UnmanagedType.Struct)] object IndexOrName);
      /// <summary>
      ///<para>Use this method to remove a schedule constraint from the schedule constraints collection.</para>
      /// </summary>
      /// <param name="IndexOrName">The item index or name. Use an <b>Integer</b> value to specify the index of the EDK schedule constraint that is 
      /// to be removed from the collection. Index <b>1</b> refers to the first EDK schedule constraint in 
      /// the collection, index <b>2</b> refers to the second EDK schedule constraint, and so forth. 
      /// Alternatively, use a <b>String</b> value to specify the name of the EDK schedule constraint that is to be removed from the collection.</param>
      [DispId(1610809351)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Remove([In][MarshalAs(UnmanagedType.Struct)] object IndexOrName);
      /// <summary>
      ///<para>Use this method to remove all schedule constraints from the schedule constraints collection.</para>
      /// </summary>
      [DispId(1610809352)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Clear();
      /// <summary>
      ///<para>Use this method to check all schedule constraints in the schedule constraints collection for consistency. You should call this method after you create or modify the schedule subproblem.</para>
      /// </summary>
      /// <param name="ErrorReport">If the method returns <b>False</b>, then something is wrong with the schedule constraints collection, and this provides an error report.</param>
      /// <returns><b>True</b> indicates that all schedule constraints in the collection and the collection itself are consistent; <b>False</b> indicates otherwise.</returns>
      [DispId(1610809355)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      bool Check([In][Out][MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
      /// <summary>
      /// DispId -4 is the COM new-enumerator id that foreach relies on for schedule constraints.
      /// TypeLibFunc(64) hides the member. The custom marshaler turns the COM enumerator into an
      /// IEnumerator, and 'new' makes this slot replace the inherited GetEnumerator.
      /// </summary>
      [DispId(-4)][TypeLibFunc(64)][MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
      new System.Collections.IEnumerator GetEnumerator();
   }

   /// <summary>
   ///<para>A schedule subproblem in the EDK. This class provides methods to add and remove hard constraints or soft constraints to this subproblem, to remove all constraints, and to check this subproblem for consistency.</para>
   /// </summary>
   [Guid("B715EA93-447F-408C-8643-E6E2AFC2E52A")]
   [TypeLibType(4304)]
   [ComImport]
   public interface _EDKScheduleSubproblem
   {
      /// <summary>
      /// <para>Placeholders for interface slots that this type does not expose. Do not call them.</para>
      /// </summary>
      void ReservedSlot1();
      /// <summary>
      /// These placeholders keep Check and OriginalScheduleMeetsScheduleConstraints at their vtable
      /// positions. Both methods shift if the number of placeholders changes, because binding
      /// follows declaration order.
      /// </summary>
      void ReservedSlot2();
      /// <summary>
      /// This is the third placeholder. Check must directly follow it, and
      /// OriginalScheduleMeetsScheduleConstraints must follow Check, with no members inserted
      /// between them.
      /// </summary>
      void ReservedSlot3();
      /// <summary>
      ///<para>Use this method to check a schedule subproblem for consistency.</para>
      /// </summary>
      /// <param name="ErrorReport">If the method returns <b>False</b>, then the schedule subproblem is inconsistent in some way, and this provides an error report.</param>
      /// <returns><b>True</b> indicates that the schedule subproblem is consistent; <b>False</b> indicates otherwise.</returns>
      [DispId(1610809360)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      bool Check([In][Out][MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
      /// <summary>
      ///<para>Use this method to determine if a specified schedule satisfies the schedule constraints. This method uses the <c>edkSatisfied</c> and <c>edkScheduled</c> flags to determine if a specified schedule satisfies the schedule constraints.</para>
      /// </summary>
      /// <returns><b>True</b> indicates that the specified schedule satisfies the schedule constraints; <b>False</b> indicates otherwise.</returns>
      [DispId(1610809366)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      bool OriginalScheduleMeetsScheduleConstraints();
   }

   /// <summary>
   ///<para>A collection of all schedule subproblems in the EDK.</para>
   /// </summary>
   [Guid("6931AD79-E1EF-4847-BD8F-B20EE8611F60")]
   [TypeLibType(4304)]
   [DefaultMember("Item")]
   [ComImport]
   public interface _EDKScheduleSubproblems : System.Collections.IEnumerable
   {
      /// <summary>
      ///<para>Use this method to return the number of schedule subproblems in the schedule subproblems collection.</para>
      /// </summary>
      /// <returns>The number of schedule subproblems in the schedule subproblems collection.</returns>
      [DispId(1610809347)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      int Count();
      /// <summary>
      ///<para>Use this method to remove a schedule subproblem from the schedule subproblems collection.</para>
      /// </summary>
      /// <param name="IndexOrName">The item index or name. Use an <b>Integer</b> value to specify the index of the schedule subproblem that is to be removed from the collection. Index <b>1</b> refers to the first schedule subproblem in 
      /// the collection, index <b>2</b> refers to the second schedule subproblem, and so forth. 
      /// Alternatively, use a <b>String</b> value to specify the name of the schedule subproblem that is to be removed.</param>
      [DispId(1610809348)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Remove([In][MarshalAs(UnmanagedType.Struct)] object IndexOrName);
      /// <summary>
      ///<para>Use this method to delete all schedule subproblems from the schedule subproblems collection.</para>
      /// </summary>
      [DispId(1610809349)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Clear();
      /// <summary>
      ///<para>Use this method to check all schedule subproblems in the schedule subproblems collection for consistency. You should call this method after you create or modify subproblems.</para>
      /// </summary>
      /// <param name="ErrorReport">If the method returns <b>False</b>, then something is wrong with the schedule subproblem collection, and this provides an error report.</param>
      /// <returns><b>True</b> indicates that all schedule subproblems and the schedule subproblem collection are consistent; <b>False</b> indicates otherwise.</returns>
      [DispId(1610809350)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      bool Check([In][Out][MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
      /// <summary>
      ///<para>Use the <c>Item</c> property to get the schedule subproblem from the schedule subproblems collection that is associated with the specified index or name.</para>
      /// </summary>
      /// <param name="IndexOrName">The item index or name. Use an <b>Integer</b> value to specify the index of the schedule subproblem that is 
      /// to be returned from this collection. Index <b>1</b> refers to the first schedule 
      /// subproblem in the collection, index <b>2</b> refers to the second schedule subproblem, 
      /// and so forth. Alternatively, use a <b>String</b> value to specify the name of the schedule 
      /// subproblem that is to be returned from this collection. Use the <c>Add</c> method to 
      /// assign a name to a schedule subproblem.</param>
      /// <returns>The schedule subproblem associated with the specified index or name.</returns>
      [DispId(0)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKScheduleSubproblem Item([In][Optional][DefaultParameterValue((short)1)][MarshalAs(UnmanagedType.Struct)] object IndexOrName);
      /// <summary>
      /// DispId -4 is the COM new-enumerator id, so foreach over schedule subproblems uses this
      /// method. TypeLibFunc(64) hides it. The marshaler bridges the COM enumerator to IEnumerator,
      /// and 'new' hides the IEnumerable member.
      /// </summary>
      [DispId(-4)][TypeLibFunc(64)][MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
      new System.Collections.IEnumerator GetEnumerator();
      /// <summary>
      ///<para>Use this method to add a new schedule subproblem to the schedule subproblems collection.</para>
      /// </summary>
      /// <param name="Name">The name of the new schedule subproblem.</param>
      /// <returns>The newly created schedule subproblem.</returns>
      [DispId(1610809356)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKScheduleSubproblem Add([In][Optional][MarshalAs(UnmanagedType.BStr)] string Name);
   }

   /// <summary>
   ///<para>A schedule task in the EDK.</para>
   /// </summary>
   [Guid("CD5271F7-DDD8-4237-8FE6-2628E506DE3A")]
   [TypeLibType(4304)]
   [ComImport]
   public interface _EDKScheduleTask
   {
      /// <summary>
      /// <para>Placeholders for interface slots that this type does not expose. Do not call them.</para>
      /// </summary>
      void ReservedSlot1();
      /// <summary>
      /// These placeholders reserve the slots before Check on the schedule task interface. Calls on
      /// this dual interface bind by slot order, so removing them would call the wrong native
      /// method.
      /// </summary>
      void ReservedSlot2();
      /// <summary>
      /// This is the third placeholder. Check has to remain the member immediately after it.
      /// </summary>
      void ReservedSlot3();
      /// <summary>
      ///<para>Use this method to check the schedule task for consistency.</para>
      /// </summary>
      /// <param name="ErrorReport">If the method returns <b>False</b>, then something is wrong with the schedule task, and this provides an error report.</param>
      /// <returns><b>True</b> indicates no problems; <b>False</b> indicates otherwise.</returns>
      [DispId(1610809357)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      bool Check([In][Out][MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
   }

   /// <summary>
   ///<para>A collection of all schedule tasks in the EDK.</para>
   /// </summary>
   [Guid("213EB962-F9BA-40BB-ACE5-91D8361A6A9D")]
   [TypeLibType(4304)]
   [DefaultMember("Item")]
   [ComImport]
   public interface _EDKScheduleTasks : System.Collections.IEnumerable
   {
      /// <summary>
      ///<para>Use this method to return the number of schedule tasks in the schedule tasks collection.</para>
      /// </summary>
      /// <returns>The number of schedule tasks in the schedule tasks collection.</returns>
      [DispId(1610809349)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      int Count();
      /// <summary>
      ///<para>Use this method to remove a schedule task from the schedule tasks collection.</para>
      /// </summary>
      /// <param name="IndexOrName">The item index or name. Use an <b>Integer</b> value to specify the index of the EDK schedule task that is to be 
      /// removed from the collection. Index <b>1</b> refers to the first EDK schedule task in 
      /// the collection, index <b>2</b> refers to the second EDK schedule task, and so forth. 
      /// Alternatively, use a <b>String</b> value to specify the name of the EDK schedule task 
      /// that is to be removed from the collection.</param>
      [DispId(1610809350)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Remove([In][MarshalAs(UnmanagedType.Struct)] object IndexOrName);
      /// <summary>
      ///<para>Use this method to remove all schedule tasks from the schedule tasks collection.</para>
      /// </summary>
      [DispId(1610809351)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Clear();
      /// <summary>
      ///<para>Checks the current schedule task collection for consistency.</para>
      /// </summary>
      /// <param name="ErrorReport">Gets an error report if the method returns false.</param>
      /// <returns><b>True</b>, if all schedule tasks in the collection are consistent, otherwise False</returns>
      [DispId(1610809352)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      bool Check([In][Out][MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
      /// <summary>
      ///<para>Use the <c>Item</c> property to return the schedule task from the schedule tasks collection that has the specified index or name.</para>
      /// </summary>
      /// <param name="IndexOrName">The item index or name. Use an <c>Integer</c> value to specify the index 
      /// of the schedule task that is to be returned. Index <b>1</b> refers to the first schedule 
      /// task in the collection, index <b>2</b> refers to the second schedule task, and so forth. 
      /// Alternatively, use a <b>String</b> value to specify the name of the schedule task. Use 
      /// the <c>Add</c> method to assign a name to a schedule task.</param>
      /// <returns>The schedule task from the schedule tasks collection that has the specified index or name.</returns>
      [DispId(0)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKScheduleTask Item([In][Optional][DefaultParameterValue((short)1)][MarshalAs(UnmanagedType.Struct)] object IndexOrName);
      /// <summary>
      /// DispId -4 is the COM new-enumerator id that makes foreach over schedule tasks work.
      /// TypeLibFunc(64) hides it in the type library. The marshaler wraps the COM enumerator, and
      /// 'new' replaces the inherited member.
      /// </summary>
      [DispId(-4)][TypeLibFunc(64)][MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
      new System.Collections.IEnumerator GetEnumerator();
      /// <summary>
      ///<para>Use this method to add a new schedule task to the schedule tasks collection.</para>
      /// </summary>
      /// <param name="Name">The name of the new schedule task.</param>
      /// <param name="OriginalTimeBlockID">Optional. The ID of the original (currently scheduled) time block assigned to the new schedule task. If omitted, you can later use the <c>EDKScheduleTask.OriginalTimeBlockID</c> property to specify this ID.</param>
      /// <returns>The newly created schedule task.</returns>
      [DispId(1610809358)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKScheduleTask Add([In][MarshalAs(UnmanagedType.BStr)] string Name, [In][Optional][MarshalAs(UnmanagedType.Struct)] object OriginalTimeBlockID);
   }

   /// <summary>
   ///<para>The EDK object itself. For documentation purposes, this object is called <c>EDKApplication</c>, but within an application, use the <c>Object</c> keyword or the object's name instead.</para>
   /// </summary>
   [Guid("91F5742A-6728-485F-8D4B-5F734A48E555")]
   [TypeLibType(4304)]
   [ComImport]
   public interface _EDKSettings
   {
      /// <summary>
      ///<para>Use this method to restore the default settings for the EDK object. The default settings values are:</para> <para><b><c>edkDefaultSettingDisplayInternalErrorMessages</c> = False</b></para> 
      /// </summary>
      [DispId(1610809355)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void RestoreDefaults();
      /// <summary>
      ///<para>Use this method to check the EDK object and all of its data members for consistency.</para> <para>This method actually calls the <c>Check</c> method of every class in the EDK. Note that it calls the <c>Check</c> method of the schedule problem and recipe problem classes, but it does <i>not</i> call the <c>Check</c> method of the schedule solver or recipe solver class.</para>
      /// </summary>
      /// <param name="ErrorReport">If the method returns <b>False</b>, then something is wrong with the EDK object, and this provides an error report. You must enlarge the "Error report" window to see the entire error report. Alternatively, you can set the execution parameter flag <c>edkDefaultSettingDisplayInternalErrorMessages</c> to True and the error report will be a much more complete and verbose message box.</param>
      /// <returns><b>True</b> indicates that the specified EDK object is completely consistent; <b>False</b> indicates otherwise.</returns>
      [DispId(1610809358)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      bool Check([In][Out][MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
      /// <summary>
      ///<para>If set to <b>True</b>, the EDK object automatically displays a more complete and verbose message box whenever an error occurs. If set to <b>False</b>, the EDK object only returns an error report message within the error report string. The default value is <b>False</b>.</para> <para>This setting works with the DLL, COM server and OCX interfaces only, and is ignored by the .NET interface.</para>
      /// </summary>
      /// <param name="p_Val">The parameter <c>p_Val</c> is a <b>Bool</b>.</param>
      [DispId(1610809359)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [TypeLibFunc(64)]
      void SetDisplayInternalErrorMessages([In][Out] ref bool p_Val);
      /// <summary>
      ///<para>Returns <b>True</b> if the EDK object automatically displays a more complete and verbose message box whenever an error occurs, <b>False</b> if the EDK object only returns an error report message string.</para>
      /// </summary>
      /// <returns>The parameter <c>p_Val</c> is a <b>Bool</b>.</returns>
      [DispId(1610809360)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [TypeLibFunc(64)]
      bool GetDisplayInternalErrorMessages();
   }

   /// <summary>
   ///<para>A soft constraint in the EDK. This class provides methods to apply a specified penalty function to this soft constraint.</para>
   /// </summary>
   [Guid("F00240CC-42DC-45CD-B22C-7D43429D6360")]
   [TypeLibType(4304)]
   [ComImport]
   public interface _EDKSoftConstraint
   {
      /// <summary>
      /// <para>Placeholders for interface slots that this type does not expose. Do not call them.</para>
      /// </summary>
      void ReservedSlot1();
      /// <summary>
      /// These placeholders keep ApplyPenaltyFunction at its vtable slot. Because binding follows
      /// declaration order, the method must stay behind exactly three entries.
      /// </summary>
      void ReservedSlot2();
      /// <summary>
      /// This is the third placeholder. ApplyPenaltyFunction must follow it directly, or calls
      /// would reach a different native entry.
      /// </summary>
      void ReservedSlot3();
      /// <summary>
      ///<para>Use this method to apply a specified penalty function to this soft constraint. The penalty function uses the <c>Deviation</c> value to determine the penalty value, which in turn is used to penalize the objective function being optimized. Specifying <b>0</b> for the <c>Deviation</c> parameter using <c>edkQuadraticdGTZero</c> or <c>edkQuadraticLIZero</c> for the <c>FunctionType</c> parameter, <b>1</b> using <c>edkStep</c>, <c>edkLinearGT1</c>, or <c>edkLinearLT1</c>, and <b>0.5</b> using <c>edkGE5</c> or <c>edkLE5</c> satisfies the constraint and thus results in a penalty of 0.</para>
      /// </summary>
      /// <param name="Deviation">Use this parameter to pass the result of the constraint left side operand minus the constraint right side operand. The EDK Solvers use this result to determine if this constraint is satisfied. Specifying <b>0</b> for the 
      /// <c>Deviation</c> parameter using <c>edkQuadraticGTZero</c> or <c>edkQuadraticLIZero</c> 
      /// for the <c>FunctionType</c> parameter, <b>1</b> using <c>edkStepFunction</c>, <c>edkLinearGT1</c>, 
      /// or <c>edkLinearLT1</c>, and <b>0.5</b> using ,<c>edkGE5</c> or <c>edkLE5</c> satisfies the constraint and thus results in a penalty of 0.</param>
      /// <param name="FunctionType">Use this parameter to pass the type of penalty function to apply to this soft constraint.</param>
      /// <param name="C1">Use this parameter to pass the value of parameter <i>c1</i> in the penalty function formulas that are described in the discussion of the <c>EDKSoftConstraint</c> object.</param>
      /// <param name="C2">Use this parameter to pass the value of parameter <i>c2</i> in the penalty function formulas that are described in the discussion of the <c>EDKSoftConstraint</c> object.</param>
      [DispId(1610809356)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void ApplyPenaltyFunction([In] double Deviation, [In] EDKPenaltyFunction FunctionType, [In] double C1, [In] double C2);
   }

   /// <summary>
   ///<para>A collection of all soft constraints in the EDK.</para>
   /// </summary>
   [Guid("4501CA3F-4138-46A0-96D2-E016F7CDD912")]
   [TypeLibType(4304)]
   [DefaultMember("Item")]
   [ComImport]
   public interface _EDKSoftConstraints : System.Collections.IEnumerable
   {
      /// <summary>
      ///<para>Use this method to add a new soft constraint to the soft constraints collection.</para>
      /// </summary>
      /// <param name="Name">Optional. The name associated with the new soft constraint. If omitted, a unique name is assigned to this soft constraint. Use the <c>EDKSoftConstraints.Item</c> property 
      /// to return a soft constraint from the soft constraints collection and the <c>EDKSoftConstraint.Name</c> 
      /// property to change the soft constraint name.</param>
      /// <returns>The newly created soft constraint.</returns>
      [DispId(1610809346)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKSoftConstraint Add([In][Optional][MarshalAs(UnmanagedType.BStr)] string Name);
      /// <summary>
      ///<para>Use this method to add return the number of soft constraints in the soft constraints collection.</para>
      /// </summary>
      /// <returns>The number of soft constraints in the soft constraints collection.</returns>
      [DispId(1610809347)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      int Count();
      /// <summary>
      ///<para>Use the <c>Item</c> property to return the soft constraint from the soft constraints collection that has the specified index or name.</para>
      /// </summary>
      /// <param name="IndexOrName">The item index or name. Use an <b>Integer</b> value to specify the index of the EDK soft constraint that is 
      /// to be returned. Index <b>1</b> refers to the first EDK soft constraint in the collection, 
      /// index <b>2</b> refers to the second EDK soft constraint, and so forth. Alternatively, 
      /// use a <b>String</b> value to specify the name of the EDK soft constraint that is to be 
      /// returned.</param>
      /// <returns>The soft constraint from the soft constraints collection that has the specified index or name.</returns>
      [DispId(0)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      EDKSoftConstraint Item([In][Optional][DefaultParameterValue((short)1)][MarshalAs(UnmanagedType.Struct)] object IndexOrName);
      /// <summary>
      ///<para>Use this method to remove a soft constraint from the soft constraints collection.</para>
      /// </summary>
      /// <param name="IndexOrName">The item index or name. Use an <b>Integer</b> value to specify the index of the EDK soft constraint that is 
      /// to be removed from the collection. Index <b>1</b> refers to the first EDK soft constraint 
      /// in the collection, index <b>2</b> refers to the second EDK soft constraint, and so forth. 
      /// Alternatively, use a <b>String</b> value to specify the name of the EDK soft constraint 
      /// that is to be removed from the collection.</param>
      [DispId(1610809348)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Remove([In][MarshalAs(UnmanagedType.Struct)] object IndexOrName);
      /// <summary>
      ///<para>Use this method to remove all soft constraints from the soft constraints collection.</para>
      /// </summary>
      [DispId(1610809349)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Clear();
      /// <summary>
      /// DispId -4 is the COM new-enumerator id, so foreach over soft constraints calls this
      /// method. TypeLibFunc(64) hides it. The custom marshaler adapts the COM enumerator to
      /// IEnumerator, and 'new' hides the IEnumerable member.
      /// </summary>
      [DispId(-4)][TypeLibFunc(64)][MethodImpl(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
      new System.Collections.IEnumerator GetEnumerator();
   }

   /// <summary>
   ///<para>The recipe and schedule stop conditions. Use this object to set stop conditions for the recipe and schedule problems attached to an EDK object.</para>
   /// </summary>
   [Guid("2DE563C4-ED89-457B-98E6-2BDF4F7809FC")]
   [TypeLibType(4304)]
   [ComImport]
   public interface _EDKStopConditions
   {
      /// <summary>
      ///<para>Use this method to check the values of the stop conditions for consistency.</para>
      /// </summary>
      /// <param name="ErrorReport">When the method returns <b>False</b>, this parameter contains an error report.</param>
      /// <returns><b>True</b> if the RecipeStopConditions and ScheduleStopConditions are consistent, otherwise <b>False</b></returns>
      [DispId(1610809360)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      bool Check([In][Out][MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
      /// <summary>
      ///<para>Use this method to set the stop conditions to the default values.</para>
      /// </summary>
      [DispId(1610809371)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      void Clear();
   }

   /// <summary>
   /// <para>The event sink interface of the EDK application object.</para> 
   /// </summary>
   [Guid("5784A136-ADF0-477F-B394-361B9958BD5C")]
   [TypeLibType(4240)]
   [ComImport]
   [InterfaceType(2)]
   public interface __EDKApplication
   {
      /// <summary>
      ///<para>Occurs when an internal iteration is complete.</para>
      /// </summary>
      /// <param name="Result">The best value that the EDK Solvers have found to this point in the optimization procedure.</param>
      [DispId(1)]
      [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.InternalCall)]
      void NeedEvaluation([In][Out] ref double Result);
      /// <summary>
      ///<para>Use this method to stop optimization (typically when a Solver finishes solving).</para>
      /// </summary>
      /// <param name="StopFlag">Use this parameter to cause the current optimization statement to return. Set the value of this parameter to <b>True</b> to interrupt the EDK's optimization procedures.</param>
      [DispId(2)]
      [MethodImpl(MethodImplOptions.PreserveSig|MethodImplOptions.InternalCall)]
      void Trial([In][Out] ref bool StopFlag);
   }


   /// <summary>
   /// This delegate mirrors __EDKApplication.NeedEvaluation, and the signature must match it for
   /// event binding. Result is passed by reference in both directions, so a handler reads the value
   /// it receives and can write a value back to the caller. Changing the parameter to by-value
   /// would drop anything the handler writes.
   /// </summary>
   [ComVisible(false)]
   public delegate void __EDKApplication_NeedEvaluationEventHandler( [In][Out] ref double Result);
   /// <summary>
   /// This delegate mirrors __EDKApplication.Trial. StopFlag is passed by reference, so a handler
   /// that sets it to true sends that value back to the EDK, which the sink's documentation
   /// describes as interrupting optimization. Leaving the value unchanged lets the run continue.
   /// </summary>
   [ComVisible(false)]
   public delegate void __EDKApplication_TrialEventHandler( [In][Out] ref bool StopFlag);
}
