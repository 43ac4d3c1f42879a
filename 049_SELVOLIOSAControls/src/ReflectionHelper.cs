namespace SELVOLIO.SA.Controls
{
    using System;
    using System.Linq;
    using System.Reflection;

    /// <summary>
    /// Reads, writes and calls public instance members of a view control by name (PreviewControl's
    /// Get/SetViewControlPropertyValue and InvokeViewControlMethod).
    /// </summary>
    internal static class ReflectionHelper
    {
        private const BindingFlags Flags = BindingFlags.Public | BindingFlags.Instance;

        public static object GetPropertyValue(object target, string propertyName)
        {
            return GetProperty(target, propertyName).GetValue(target, null);
        }

        public static void SetPropertyValue(object target, string propertyName, object value)
        {
            var property = GetProperty(target, propertyName);
            // Values of another type (e.g. a double for RichTextBox.ZoomFactor) are converted to the property's type.
            if (value != null && !property.PropertyType.IsInstanceOfType(value))
                value = Convert.ChangeType(value, property.PropertyType);
            property.SetValue(target, value, null);
        }

        public static object InvokeMethod(object target, string methodName, params object[] parameters)
        {
            parameters = parameters ?? new object[0];
            var method = target.GetType().GetMethods(Flags).FirstOrDefault(m => m.Name == methodName && m.GetParameters().Length == parameters.Length);
            if (method == null)
                throw new MissingMethodException(target.GetType().FullName, methodName);
            return method.Invoke(target, parameters);
        }

        private static PropertyInfo GetProperty(object target, string propertyName)
        {
            // The most derived property wins where a control hides a base property with 'new'.
            var property = target.GetType().GetProperties(Flags).FirstOrDefault(p => p.Name == propertyName);
            if (property == null)
                throw new MissingMemberException(target.GetType().FullName, propertyName);
            return property;
        }
    }
}
