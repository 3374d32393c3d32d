using System;
using System.Reflection;

namespace Galvator.DT.TimeSeries
{
    public static class ExtensionMethods
    {
        /// <summary>
        /// This method creates an instance of Model derived class for a Type t.
        /// If t has no constructor that takes no arguments, an exception is thrown.
        /// If t is not derived from Model class, an exception is thrown.
        /// </summary>
        /// <param name="t"> Type of the model that is derived from class Model </param>
        /// <returns> an instance of the model object </returns>
        public static Model GetModelObject(this Type t)
        {
            // Walks the base-type chain up to Model; reaching null means t does not derive from
            // it.
            Type checkModel = t.BaseType;
            while (checkModel != typeof(Model))
            {
                if (checkModel == null)
                {
                    throw new ArgumentException("Argument is not an instance of class Model", "t");
                }
                checkModel = checkModel.BaseType;
            }
            ConstructorInfo[] ci = t.GetConstructors();
            ConstructorInfo chosenCi = null;
            // If several parameterless public constructors existed the last one found would be
            // used; only public constructors are searched.
            foreach (ConstructorInfo i in ci)
            {
                if (i.GetParameters().Length == 0)
                {
                    chosenCi = i;
                }
            }
            if (chosenCi == null)
            {
                throw new ArgumentException("Argument has no constructor that takes no arguments", "t");
            }
            return (Model)chosenCi.Invoke(new object[] { });
        }
    }
}
