/*
 * Lists a type's public instance property names and maps names back to PropertyInfo objects,
 * keeping their order. A name with no such property yields a null entry.
 */
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace QuaroZo.Utilities.Reflection
{
  public static class ReflectionHelper
  {
    public static IList<string> RetrievePropertyNames<T>()
    {
      return typeof(T).GetProperties(BindingFlags.Public | BindingFlags.Instance).Select(p => p.Name).ToList();
    }

    public static IList<PropertyInfo> RetrievePropertyAccessors<T>(IList<string> names)
    {
      return names.Select(n => typeof(T).GetProperty(n, BindingFlags.Public | BindingFlags.Instance)).ToList();
    }
  }
}
