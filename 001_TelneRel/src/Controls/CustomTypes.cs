/*
 * A type description provider wraps the default provider of a given type and passes each
 * descriptor it returns, with the instance, to FCTBTypeDescriptor. An event descriptor connects
 * handlers to the BindingTextChanged event of a RichCodeTextBox.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    /// <summary>
    /// Add the Text Changed event to the designer properties tab
    /// </summary>
    internal class FCTBDescriptionProvider : TypeDescriptionProvider
    {
        /// <summary>
        /// The provider already registered for the type becomes the parent, so calls that are not
        /// overridden here fall through to it.
        /// </summary>
        public FCTBDescriptionProvider(Type type) :
            base(GetDefaultTypeProvider(type))
        { }

        static TypeDescriptionProvider GetDefaultTypeProvider
            (Type type)
        {
            return TypeDescriptor.GetProvider(type);
        }

        public override ICustomTypeDescriptor GetTypeDescriptor
            (Type objectType, object instance)
        {
            ICustomTypeDescriptor
            Descriptor = base.GetTypeDescriptor(objectType,
                instance);
            return new FCTBTypeDescriptor(Descriptor, instance);
        }
    }

    internal class FooTextChangedDescriptor : EventDescriptor
    {
        public FooTextChangedDescriptor(MemberDescriptor desc) : base(desc) { }

        /// <summary>
        /// The handler is attached to BindingTextChanged on the component, which matches the
        /// ComponentType and EventType reported below.
        /// </summary>
        public override void AddEventHandler(object component, Delegate value)
        {
            (component as RichCodeTextBox).BindingTextChanged += value as EventHandler;
        }

        public override Type ComponentType
        {
            get { return typeof(RichCodeTextBox); }
        }

        public override Type EventType
        {
            get { return typeof(EventHandler); }
        }

        /// <summary>
        /// Returning true tells designers and binding that several handlers may be attached, which
        /// the += subscription supports.
        /// </summary>
        public override bool IsMulticast
        {
            get { return true; }
        }

        public override void RemoveEventHandler(object component, Delegate value)
        {
            (component as RichCodeTextBox).BindingTextChanged -= value as EventHandler;
        }
    }

}
