/*
 * Lets a PropertyGrid show and edit entries that are defined at run time instead of declared as
 * properties. The bag answers the grid's type-descriptor queries, and GetProperties wraps each
 * item in a descriptor carrying display name, description, category and converter attributes.
 * Every descriptor reads and writes its own item's DefaultValue and ignores the component it is
 * given, so grid edits end up on the items, not on EditedObject. The converters fill drop-down
 * lists from an item's Datasource, limit which members of a font, pen or in/out pair expand, and
 * format pens and pairs as single-line text.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;

namespace sellaTia.LongProfile
{
    /// <summary>
    /// One grid entry defined at run time. Its Datasource lists the values EnumStringConverter
    /// offers.
    /// </summary>
    internal class sellaTiaPropertyItem
    {
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public string Description { get; set; }
        public string Category { get; set; }
        public object DefaultValue { get; set; }
        public bool IsReadOnly { get; set; }
        public string TypeName { get; set; }
        public int Position { get; set; }
        public object Datasource { get; set; }
        public TypeConverter CustomTypeConverter { get; set; }

        /// <summary>
        /// The property type comes from the run-time type of the initial value; a null value makes
        /// the property a String.
        /// </summary>
        public sellaTiaPropertyItem(string name, string display_name, string description, string category, object default_value, bool is_read_only = false)
        {
            this.Name = name;
            this.DisplayName = display_name;
            this.Description = description;
            this.Category = category;
            this.DefaultValue = default_value;
            this.IsReadOnly = is_read_only;
            // Example: a default of 5 gives System.Int32 with its Int32Converter.
            Type type = default_value == null ? typeof(string) : default_value.GetType();
            // The assembly-qualified name lets PropertyType rebuild the type with Type.GetType
            // even when it lives in another assembly.
            this.TypeName = type.AssemblyQualifiedName;
            // Only this converter's type reaches the grid, through the attribute added in
            // GetProperties.
            this.CustomTypeConverter = TypeDescriptor.GetConverter(type);
            // Every item starts at Position 0, and OrderBy is stable, so items with equal
            // positions keep their list order.
            this.Position = 0;
        }
    }

    /// <summary>
    /// Descriptor that reads and writes its sellaTiaPropertyItem rather than the component passed
    /// in: the live value is the item's DefaultValue.
    /// </summary>
    internal class sellaTiaPropertyDescriptor : PropertyDescriptor
    {
        public sellaTiaPropertyItem Item { get; private set; }

        public sellaTiaPropertyDescriptor(sellaTiaPropertyItem item, Attribute[] attrs) : base(item.Name, attrs)
        {
            this.Item = item;
        }

        public override Type PropertyType { get { return Type.GetType(this.Item.TypeName); } }
        /// <summary>
        /// The item type is reported here, not the bag, even though the bag is what the grid edits.
        /// </summary>
        public override Type ComponentType { get { return this.Item.GetType(); } }
        public override bool IsReadOnly { get { return this.Item.IsReadOnly; } }
        /// <summary>
        /// The component argument is ignored; the value lives only in the item.
        /// </summary>
        public override object GetValue(object component) { return this.Item.DefaultValue; }
        /// <summary>
        /// No type check is made, so whatever the grid or its converter produces is stored as is.
        /// </summary>
        public override void SetValue(object component, object value) { this.Item.DefaultValue = value; }
        /// <summary>
        /// Reset is unsupported, and because ShouldSerializeValue is false the grid never shows a
        /// value as changed from its default.
        /// </summary>
        public override void ResetValue(object component) { }
        public override bool CanResetValue(object component) { return false; }
        public override bool ShouldSerializeValue(object component) { return false; }
    }

    /// <summary>
    /// Property container shown in a PropertyGrid. It describes itself through
    /// ICustomTypeDescriptor, so the grid lists the items in Properties, ordered by Position.
    /// EditedObject is the node, link or settings object the items were read from.
    /// </summary>
    internal class sellaTiaPropertyBag : ICustomTypeDescriptor
    {
        public List<sellaTiaPropertyItem> Properties { get; } = new List<sellaTiaPropertyItem>();
        public object EditedObject { get; set; }

        public PropertyDescriptorCollection GetProperties(Attribute[] attributes)
        {
            List<PropertyDescriptor> props = new List<PropertyDescriptor>();
            // Position alone decides the order in which rows are listed.
            foreach (sellaTiaPropertyItem item in this.Properties.OrderBy(p => p.Position))
            {
                List<Attribute> attrs = new List<Attribute>();
                // A null DisplayName falls back to Name, and null description or category fall
                // back to empty text.
                attrs.Add(new DisplayNameAttribute(item.DisplayName ?? item.Name));
                attrs.Add(new DescriptionAttribute(item.Description ?? string.Empty));
                attrs.Add(new CategoryAttribute(item.Category ?? string.Empty));
                if (item.CustomTypeConverter != null)
                {
                    // The grid creates its own converter instance from this type, so any state
                    // held by the item's instance is not carried over.
                    attrs.Add(new TypeConverterAttribute(item.CustomTypeConverter.GetType()));
                }
                props.Add(new sellaTiaPropertyDescriptor(item, attrs.ToArray()));
            }
            return new PropertyDescriptorCollection(props.ToArray());
        }

        public PropertyDescriptorCollection GetProperties() { return this.GetProperties(new Attribute[0]); }
        public AttributeCollection GetAttributes() { return TypeDescriptor.GetAttributes(this, true); }
        public string GetClassName() { return TypeDescriptor.GetClassName(this, true); }
        public string GetComponentName() { return TypeDescriptor.GetComponentName(this, true); }
        public TypeConverter GetConverter() { return TypeDescriptor.GetConverter(this, true); }
        public EventDescriptor GetDefaultEvent() { return TypeDescriptor.GetDefaultEvent(this, true); }
        /// <summary>
        /// No property is marked as the default one.
        /// </summary>
        public PropertyDescriptor GetDefaultProperty() { return null; }
        public object GetEditor(Type editorBaseType) { return TypeDescriptor.GetEditor(this, editorBaseType, true); }
        public EventDescriptorCollection GetEvents() { return TypeDescriptor.GetEvents(this, true); }
        public EventDescriptorCollection GetEvents(Attribute[] attributes) { return TypeDescriptor.GetEvents(this, attributes, true); }
        /// <summary>
        /// The bag is returned as owner, although the descriptors never read it.
        /// </summary>
        public object GetPropertyOwner(PropertyDescriptor pd) { return this; }
    }

    /// <summary>
    /// Offers the values in the item's Datasource and turns the chosen text back into that value.
    /// </summary>
    internal class EnumStringConverter : TypeConverter
    {
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context) { return true; }
        /// <summary>
        /// Exclusive values turn the field into a pick list, so free text cannot be typed.
        /// </summary>
        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context) { return true; }
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) { return sourceType == typeof(string); }

        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // This cast only works when the row comes from a sellaTiaPropertyDescriptor whose
            // Datasource is an ICollection; anything else throws InvalidCastException.
            return new StandardValuesCollection((ICollection)((sellaTiaPropertyDescriptor)context.PropertyDescriptor).Item.Datasource);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            // The chosen text is matched against each value's ToString, and the first match wins
            // when values repeat. Example: with Datasource {1, 2, 3}, the text "2" returns the
            // integer 2.
            foreach (object item in GetStandardValues(context))
            {
                if (item.ToString().Equals(value))
                {
                    return item;
                }
            }
            // Text that matches no value is returned unchanged, as a string.
            return value;
        }
    }

    /// <summary>
    /// Expands a font into the two members the settings take from it: Name and Size.
    /// </summary>
    internal class FontConverterAdjustment : FontConverter
    {
        public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
        {
            PropertyDescriptorCollection all = TypeDescriptor.GetProperties(typeof(Font), attributes);
            // Only Name and Size appear under the font row.
            return new PropertyDescriptorCollection(new PropertyDescriptor[] { all["Name"], all["Size"] });
        }
    }

    /// <summary>
    /// Expands a pen into the members the settings take from it: Color, DashStyle and Width.
    /// </summary>
    internal class PenConverter : ExpandableObjectConverter
    {
        public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
        {
            PropertyDescriptorCollection all = TypeDescriptor.GetProperties(typeof(Pen), attributes);
            // Only Color, DashStyle and Width appear under the pen row.
            return new PropertyDescriptorCollection(new PropertyDescriptor[] { all["Color"], all["DashStyle"], all["Width"] });
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            Pen pen = value as Pen;
            if (destinationType == typeof(string) && pen != null)
            {
                // Example: a red solid pen of width 2 gives "Red; Solid; 2". No culture is passed,
                // so the width follows the current culture.
                return string.Format("{0}; {1}; {2}", pen.Color.Name, pen.DashStyle, pen.Width);
            }
            // Other values and destination types use the expandable converter's default text.
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }

    /// <summary>
    /// Adds nothing, so it behaves exactly like SizeConverter.
    /// </summary>
    internal class PageSizeConverter : SizeConverter
    {
    }

    /// <summary>
    /// Adds nothing, so it behaves exactly like SizeConverter.
    /// </summary>
    internal class MarginsSizeConverter : SizeConverter
    {
    }

    /// <summary>
    /// Expands the in and out values of a node's table data.
    /// </summary>
    internal class PairOfInOutValuesFTypeConverter : ExpandableObjectConverter
    {
        public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
        {
            PropertyDescriptorCollection all = TypeDescriptor.GetProperties(typeof(cPairOfInOutValuesF), attributes);
            // Only In and Out appear under the pair row.
            return new PropertyDescriptorCollection(new PropertyDescriptor[] { all["In"], all["Out"] });
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            cPairOfInOutValuesF pair = value as cPairOfInOutValuesF;
            if (destinationType == typeof(string) && pair != null)
            {
                // Unlike the pen text, this uses the culture the grid passes. Example: In 1.5 and
                // Out 2 under the invariant culture give "1.5 / 2".
                return string.Format(culture, "{0} / {1}", pair.In, pair.Out);
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
