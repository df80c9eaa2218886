// Helper of the service stand-ins: late-bound reads and calls on objects other stand-ins hand in
// (the shell's user info and registry, the data container), public members of the class or its interfaces.
using System;
using System.Linq;
using System.Reflection;

namespace Interop
{
    internal static class Late
    {
        public static object Get(object target, string name)
        {
            PropertyInfo p = Find(target, t => t.GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase));
            if (p != null) return p.GetValue(target, null);
            return Call(target, name);
        }

        /// <summary>Follows a dotted chain of members, e.g. "Chipset.Chips.First".</summary>
        public static object Path(object target, string members)
        {
            foreach (string name in members.Split('.')) target = Get(target, name);
            return target;
        }

        /// <summary>Like Get, but Nothing when the member is missing or fails.</summary>
        public static object TryGet(object target, string name)
        {
            try { return target == null ? null : Get(target, name); }
            catch (Exception) { return null; }
        }

        public static object Call(object target, string name, params object[] args)
        {
            MethodInfo m = Find(target, t => t.GetMethods(BindingFlags.Public | BindingFlags.Instance)
                .FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase) && x.GetParameters().Length >= args.Length));
            if (m == null) throw new MissingMemberException(target.GetType().FullName, name);
            ParameterInfo[] ps = m.GetParameters();
            object[] all = new object[ps.Length];
            for (int i = 0; i < ps.Length; i++) all[i] = i < args.Length ? args[i] : (ps[i].HasDefaultValue ? ps[i].DefaultValue : Type.Missing);
            object result = m.Invoke(target, all);
            Array.Copy(all, args, args.Length);
            return result;
        }

        public static void Set(object target, string name, object value)
        {
            PropertyInfo p = Find(target, t => t.GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase));
            if (p == null) throw new MissingMemberException(target.GetType().FullName, name);
            p.SetValue(target, value, null);
        }

        /// <summary>A registry value (CRegAccess.GetValue(name, ByRef value)), or "" when there is no registry.</summary>
        public static string Registry(object registry, string name)
        {
            if (registry == null) return "";
            object[] args = { name, null };
            Call(registry, "GetValue", args);
            return Convert.ToString(args[1]);
        }

        /// <summary>The user id of a user info object (UserID), or the login name when none is given.</summary>
        public static string UserId(object userInfo)
        {
            if (userInfo == null) return Environment.UserName;
            return Convert.ToString(Get(userInfo, "UserID"));
        }

        /// <summary>
        /// The next answer of the shell's answer queue (Stubs.AnswerQueue) for a dialog: True when one was queued;
        /// answer is Nothing when it is "Cancel".
        /// </summary>
        public static bool QueuedAnswer(out string answer)
        {
            if (!Stubs.AnswerQueue.TryDequeue(out answer)) return false;
            if (answer.Trim().Equals("Cancel", StringComparison.OrdinalIgnoreCase)) answer = null;
            return true;
        }

        private static T Find<T>(object target, Func<Type, T> lookup) where T : class
        {
            Type type = target.GetType();
            return lookup(type) ?? type.GetInterfaces().Select(lookup).FirstOrDefault(x => x != null);
        }
    }
}
