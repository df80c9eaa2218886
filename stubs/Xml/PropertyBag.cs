// Stand-in for the VB runtime's PropertyBag (VBRUN.PropertyBag): named values, written and read back by name
// (names compare without case, as in VB). A value equal to its default is not stored; a missing name reads
// as the default given.
using System;
using System.Collections.Generic;

namespace VBRUN
{
    public class PropertyBag
    {
        private readonly Dictionary<string, object> values_ = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public void WriteProperty(string Name, object Value, object DefaultValue = null)
        {
            if (DefaultValue != null && Equals(Value, DefaultValue)) values_.Remove(Name);
            else values_[Name] = Value;
        }

        public object ReadProperty(string Name, object DefaultValue = null)
        {
            object value;
            return values_.TryGetValue(Name, out value) ? value : DefaultValue;
        }
    }
}
