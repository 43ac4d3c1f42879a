/*
 * Reads a field's value by name through reflection, covering public and non-public instance fields
 * anywhere in the object's class chain.
 */
using System;
using System.Reflection;

namespace Selvolio.RaComfoBox.View.SendKeys
{
    static class ReflectionExtensions
    {
        public static object GetFieldValue(this object instance, string fieldName)
        {
            var instanceType = instance.GetType();
            FieldInfo field = null;
            // GetField does not return private fields declared on base types, so each base type is
            // searched in turn until one declares the name.
            while (instanceType != null)
            {
                field = instanceType.GetField(fieldName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
                if (field != null)
                    break;

                instanceType = instanceType.BaseType;
            }

            if (field == null)
                throw new FieldAccessException("Field " + fieldName + " was not found on type " + instance.GetType());

            return field.GetValue(instance);
        }
    }
}
