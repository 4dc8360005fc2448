using System;
using System.Reflection;
using System.Threading;

namespace LOGicModel
{
    internal static class privateExtensions
    {
        /// <summary>
        /// Convert string to proper capitalisation.
        /// Particularly useful for names of people, places, businesses with Scottish names
        /// and upper case DXCC/entity names.
        /// </summary>
        public static string Proper(this string str)
        {
            if (str == null) return str;
            var cultureInfo = Thread.CurrentThread.CurrentCulture;
            // Lowered first because ToTitleCase leaves all-capital words alone: "UNITED STATES"
            // becomes "United States". A null input returns null.
            return cultureInfo.TextInfo.ToTitleCase(str.ToLower());
        }

        /// <summary>
        /// Deep copy by reflection. The type needs a parameterless constructor. Only writable
        /// properties are copied, so fields and get-only properties keep their defaults on the
        /// copy.
        /// </summary>
        public static object CloneObject(this object objSource)
        {
            //step : 1 Get the type of source object and create a new instance of that type
            Type typeSource = objSource.GetType();
            object objTarget = Activator.CreateInstance(typeSource);

            //Step2 : Get all the properties of source object type
            PropertyInfo[] propertyInfo = typeSource.GetProperties(BindingFlags.Public | BindingFlags.Instance | BindingFlags.NonPublic);

            //Step : 3 Assign all source property to taget object 's properties
            foreach (PropertyInfo property in propertyInfo)
            {
                //Check whether property can be weitten
                if (property.CanWrite)
                {
                    //check whether property type is value type, enum or string type
                    if (property.PropertyType.IsValueType || property.PropertyType.IsEnum || property.PropertyType.Equals(typeof(System.String)))
                    {
                        // Value types, including nullables and structs, and strings are assigned
                        // directly rather than cloned.
                        property.SetValue(objTarget, property.GetValue(objSource, null), null);
                    }
                    //else property type is object/complex types, so need to recursively call this method until the end of the tree is reached
                    else
                    {
                        object objPropertyValue = property.GetValue(objSource, null);
                        if (objPropertyValue == null)
                        {
                            property.SetValue(objTarget, null, null);
                        }
                        else
                        {
                            // Any other non-null value is copied by this same method, one call per
                            // nested object.
                            property.SetValue(objTarget, objPropertyValue.CloneObject(), null);
                        }
                    }
                }
            }
            return objTarget;
        }
    }
}
