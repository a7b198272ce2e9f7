using System;
using System.Reflection;
using System.Windows.Forms;

namespace CyvaRex.Tests
{
    /// <summary>Reaches ViewImageForm's private fields and methods, as its own events and handlers do.</summary>
    static class FormAccess
    {
        const BindingFlags Any = BindingFlags.NonPublic | BindingFlags.Instance;

        public static T Get<T>(object form, string name) { return (T)form.GetType().GetField(name, Any).GetValue(form); }

        public static void Set(object form, string name, object value) { form.GetType().GetField(name, Any).SetValue(form, value); }

        /// <summary>Calls a method with args; an event handler given none gets (form, EventArgs.Empty).</summary>
        public static object Call(object form, string method, params object[] args)
        {
            MethodInfo m = form.GetType().GetMethod(method, Any);
            return m.Invoke(form, args.Length == 0 && m.GetParameters().Length == 2 ? new object[] { form, EventArgs.Empty } : args);
        }

        /// <summary>Stops the timers that the designer starts, so a test drives only what it calls.</summary>
        public static void StopTimers(object form)
        {
            foreach (var t in new[] { "timerRemoteCommand", "timerMultiple", "timerModbusIOCard", "timerMillis", "timerImageMgr" })
                Get<Timer>(form, t).Enabled = false;
        }
    }
}
