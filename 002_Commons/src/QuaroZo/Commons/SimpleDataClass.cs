using System;
using System.Collections.Generic;
using System.Reflection;

using QuaroZo.Utilities.Reflection;

namespace QuaroZo.Commons
{
    public class SimpleDataClass : IEquatable<object>
    {
        #region Overrides of Object members

        public override bool Equals(object other)
        {
            if (other == null)
            {
                return false;
            }

            
            try
            {
                // Convert.ChangeType returns the object itself when it already has this runtime
                // type and throws otherwise, so an object of any other type ends in the catch and
                // compares unequal.
                dynamic castedOther = Convert.ChangeType(other, this.GetType());

                // Passing a dynamic argument binds T at run time to the object's actual type, so
                // derived classes have their own public properties listed, not just this base's.
                var propNames = this.RetrievePropertyNames(castedOther);
                var props = this.RetrievePropertyAccessors(castedOther, propNames);
                for (int i = 0; i < props.Count; i++)
                {
                    // The static Equals takes null values, so two null properties are equal.
                    var value = props[i].GetValue(this, null);
                    var castedOtherValue = props[i].GetValue(other, null);
                    if (!object.Equals(value, castedOtherValue))
                    {
                        return false;
                    }
                }
                //Reflection stuffand dynamic is much slower than manual.
                //But manuel coding introduces code duplication. 
                //The actual compare should only compare public properties 
                //which can be found with reflection.
                //Also derived classes should unoptimize this manually if they need it.

            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// propNames is dynamic, so this call is also bound at run time; the accessors come back in
        /// the same order as the names.
        /// </summary>
        private IList<PropertyInfo> RetrievePropertyAccessors<T>(T castedOther, dynamic propNames)
        {
            return ReflectionHelper.RetrievePropertyAccessors<T>(propNames);
        }

        private IList<string> RetrievePropertyNames<T>(T castedOther)
        {
            return ReflectionHelper.RetrievePropertyNames<T>();
        }

        public override int GetHashCode()
        {
            // Same run-time binding as in Equals, so T is the concrete derived type.
            dynamic castedThis = Convert.ChangeType(this, this.GetType());

            var propNames = this.RetrievePropertyNames(castedThis);
            var props = this.RetrievePropertyAccessors(castedThis, propNames);
            int result = 0;
            for (int i = 0; i < props.Count; i++)
            {
                var value = props[i].GetValue(this, null);
                // XOR makes the hash independent of property order, and equal values cancel: two
                // properties both hashing to 5 contribute 0. A null value contributes 0.
                result = result ^ (value == null ? 0 : value.GetHashCode());
                
            }
            //Reflection stuffand dynamic is much slower than manual.
            //But manuel coding introduces code duplication. 
            //The actual compare should only compare public properties 
            //which can be found with reflection.
            //Also derived classes should unoptimize this manually if they need it.
            return result;
        }

        public override string ToString()
        {
            string result = String.Empty;


            char separator = '\t';

            dynamic castedThis = Convert.ChangeType(this, this.GetType());

            var propNames = this.RetrievePropertyNames(castedThis);
            var props = this.RetrievePropertyAccessors(castedThis, propNames);

            for (int i = 0; i < props.Count; i++)
            {
                var value = props[i].GetValue(this, null);
                // propNames[i] labels props[i], which relies on both lists sharing one order.
                result += (propNames[i].ToString() + ": " + value?.ToString() + separator);

            }
            //Reflection stuffand dynamic is much slower than manual.
            //But manuel coding introduces code duplication. 
            //The actual compare should only compare public properties 
            //which can be found with reflection.
            //Also derived classes should unoptimize this manually if they need it.
            return result.TrimEnd();
        }

        #endregion

        public List<String> FindDiffernetProperties(object other) 
        {
            if (other == null)
            {
                throw new NullReferenceException();
            }


            List<string> result = new List<string>() ;

            // The properties come from other's type, so they are read from this instance as well;
            // each must exist on both objects.
            dynamic castedOther = Convert.ChangeType(other, other.GetType());

            var propNames = this.RetrievePropertyNames(castedOther);
            var props = this.RetrievePropertyAccessors(castedOther, propNames);
            for (int i = 0; i < props.Count; i++)
            {
                var value = props[i].GetValue(this, null);
                var castedOtherValue = props[i].GetValue(other, null);
                if (!object.Equals(value, castedOtherValue))
                {

                    result.Add(propNames[i]);
                }
            }
            //Reflection stuffand dynamic is much slower than manual.
            //But manuel coding introduces code duplication. 
            //The actual compare should only compare public properties 
            //which can be found with reflection.
            //Also derived classes should unoptimize this manually if they need it.
            return result;
        }
    }
}
