/*
 * Reflection helpers that read metadata attributes from enum fields, together with the attribute
 * types they read. Each lookup finds the field by the value's ToString name and falls back to a
 * default when no field or attribute is found. The defaults are the name itself for descriptions,
 * false for Disabled and an empty name for images. GetEnumImage chains the image-name lookup into
 * a ResourceManager fetch, and GetEnumValue parses text back into a value of the default's type.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Reflection;
using System.Resources;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// 枚举帮助类
    /// </summary>
    public static class EnumHelper
    {
        /// <summary>
        /// 得到枚举类型值的描述
        /// </summary>
        /// <param name="value">枚举值</param>
        /// <returns>枚举类型值的描述</returns>
        public static string GetEnumDescription(Enum value)
        {
            DescriptionAttribute da = null;

            // 获取字段对象
            FieldInfo field = value.GetType().GetField(value.ToString());

            // 使用反射查找枚举类型值的描述
            if (field != null)
            {
                // 获取字段上的自定义属性描述
                da = Attribute.GetCustomAttribute(field, typeof(DescriptionAttribute)) as DescriptionAttribute;
            }

            // Without a DescriptionAttribute the field name is returned. A combined flags value or
            // an undefined number has a ToString such as "A, B" or "3" that names no field, so
            // that text comes back.
            return da != null ? da.Description : value.ToString();
        }

        /// <summary>
        /// 获取枚举值禁用信息
        /// </summary>
        /// <param name="value">枚举值</param>
        /// <returns>是否禁用</returns>
        public static bool GetEnumDisabled(Enum value)
        {
            DisabledAttribute[] attribute = null;

            // 获取字段对象
            FieldInfo field = value.GetType().GetField(value.ToString());

            // 查找枚举类型值是否指定为禁用
            if (field != null) attribute = field.GetCustomAttributes(typeof(DisabledAttribute), false) as DisabledAttribute[];

            // Only the first DisabledAttribute is read, since the attribute allows one per field.
            // Inherit is false, and having no attribute means not disabled.
            return attribute != null && attribute.Length > 0 ? attribute[0].Disabled : false;
        }

        /// <summary>
        /// 获取枚举值的图片资源名
        /// </summary>
        /// <param name="value">枚举值</param>
        /// <returns>资源图片名</returns>
        public static string GetEnumImageName(Enum value)
        {
            ImageNameAttribute[] attribute = null;

            // 获取字段对象
            FieldInfo field = value.GetType().GetField(value.ToString());
            
            // 查找枚举类型值是否指定资源图片
            if (field != null) attribute = field.GetCustomAttributes(typeof(ImageNameAttribute), false) as ImageNameAttribute[];

            // Default.ImageName is empty, which makes GetEnumImage skip the resource lookup and
            // return null.
            return attribute != null && attribute.Length > 0 ? attribute[0].ImageName : ImageNameAttribute.Default.ImageName;
        }

        /// <summary>
        /// 获取枚举值的资源图片
        /// </summary>
        /// <param name="value">枚举值</param>
        /// <returns>资源图片</returns>
        public static Image GetEnumImage(Enum value, ResourceManager resourceManager, CultureInfo cultureInfo)
        {
            // Stays null when no image name is set, resourceManager is null or the resource is not
            // a Bitmap.
            Image image = null;

            // 获取枚举值的图片资源名
            string imageName= GetEnumImageName(value);
            if (!string.IsNullOrEmpty(imageName))
            {
                // 查找资源图片
                image = GetResourceImage(imageName, resourceManager, cultureInfo);
            }

            return image;
        }

        /// <summary>
        /// 获取枚举值对象
        /// </summary>
        /// <param name="enumString">枚举字符串</param>
        /// <param name="defaultValue">默认值</param>
        /// <returns>枚举值对象</returns>
        public static Enum GetEnumValue(string enumString, Enum defaultValue)
        {
            Enum value = defaultValue;

            try
            {
                // Null or empty text returns defaultValue without parsing.
                if (!string.IsNullOrEmpty(enumString))
                {
                    // Matching ignores case. Enum.Parse also accepts a numeric string, which
                    // yields that number even when no member is defined for it. Any parse failure
                    // leaves defaultValue.
                    value= (Enum)Enum.Parse(defaultValue.GetType(), enumString, true);
                }
            }
            catch { }

            return value;
        }
        
        private static Image GetResourceImage(string imageName, ResourceManager resourceManager, CultureInfo cultureInfo)
        {
            Image image = null;

            try
            {
                if (!string.IsNullOrEmpty(imageName) && resourceManager != null)
                {
                    // A resource that exists but is not a Bitmap gives null through the as cast. A
                    // missing resource also gives null, and exceptions from the ResourceManager
                    // are swallowed.
                    image = resourceManager.GetObject(imageName, cultureInfo) as Bitmap;
                }
            }
            catch { }

            return image;
        }
    }

    /// <summary>
    /// 指示枚举值或枚举值的名称启用属性
    /// </summary>
    [AttributeUsage(AttributeTargets.Enum | AttributeTargets.Property | AttributeTargets.Field, Inherited = true, AllowMultiple = false)]
    public sealed class EnabledAttribute : Attribute
    {
        /// <summary>
        /// 默认启用属性
        /// </summary>
        public static readonly EnabledAttribute Default = new EnabledAttribute(true);

        /// <summary>
        /// 获取是否启用
        /// </summary>
        public bool Enabled { get; private set; }

        /// <summary>
        /// 初始化EnabledAttribute类的新实例
        /// </summary>
        /// <param name="enabled">指示枚举值或枚举值的名称启用属性</param>
        public EnabledAttribute(bool enabled) { this.Enabled = enabled; }
    }

    /// <summary>
    /// 指示枚举值或枚举值的名称禁用属性
    /// </summary>
    [AttributeUsage(AttributeTargets.Enum | AttributeTargets.Property | AttributeTargets.Field, Inherited = true, AllowMultiple = false)]
    public sealed class DisabledAttribute : Attribute
    {
        /// <summary>
        /// 默认禁用属性
        /// </summary>
        public static readonly DisabledAttribute Default = new DisabledAttribute(false);

        /// <summary>
        /// 获取是否禁用
        /// </summary>
        public bool Disabled { get; private set; }

        /// <summary>
        /// 初始化DisabledAttribute类的新实例
        /// </summary>
        public DisabledAttribute() { this.Disabled = true; }

        /// <summary>
        /// 初始化DisabledAttribute类的新实例
        /// </summary>
        /// <param name="disabled">指示枚举值或枚举值的名称禁用属性</param>
        public DisabledAttribute(bool disabled) { this.Disabled = disabled; }
    }

    /// <summary>
    /// 指示枚举值对应的图片资源名属性
    /// </summary>
    [AttributeUsage(AttributeTargets.All)]
    public class ImageNameAttribute : Attribute
    {
        /// <summary>
        /// 默认图片资源名属性
        /// </summary>
        public static readonly ImageNameAttribute Default = new ImageNameAttribute("");

        /// <summary>
        /// Starts empty, so the parameterless constructor yields the same empty name as Default.
        /// </summary>
        private string _imageName = "";

        /// <summary>
        /// 初始化ImageNameAttribute类的新实例
        /// </summary>
        public ImageNameAttribute() { }

        /// <summary>
        /// 初始化ImageNameAttribute类的新实例
        /// </summary>
        /// <param name="imageName">指示枚举值对应的图片资源名属性</param>
        [System.Runtime.TargetedPatchingOptOut("Performance critical to inline this type of method across NGen image boundaries")]
        public ImageNameAttribute(string imageName)
        {
            _imageName = imageName;
        }

        /// <summary>
        /// 与此属性关联的图片资源名
        /// </summary>
        public virtual string ImageName
        {
            // Virtual so that subclasses can compute the name; the base returns the stored value.
            get { return _imageName; }
        }

        /// <summary>
        /// 设置或获取实际的图片资源名
        /// </summary>
        protected string ImageNameValue
        {
            // Lets subclasses replace the stored name that the base ImageName returns.
            get { return _imageName; }
            set { _imageName = value; }
        }
    }
}
