using System;
using System.Collections.Generic;
using System.ComponentModel;
using FOXCore;
using FOXEnum;
using FOXProject;

namespace Foxtrot
{
	/// <summary>
	/// What an action holds, as the rows of the plain settings dialog (a property grid): one for each
	/// of its named values (a yes/no value stays one), an Add Setting row whose text names a new
	/// value to give it (it then shows that name, so the grid sees a change), its notes and its
	/// colour. Each change goes to the action given.
	/// </summary>
	internal class CActionSettings : CustomTypeDescriptor
	{
		/// <summary>The row whose text names a new setting.</summary>
		internal const string gstrADD_SETTING = "Add Setting";
		private const string mstrCATEGORY_SETTINGS = "Settings";
		private const string mstrCATEGORY_ACTION = "Action";
		private readonly CAction mobjAction;
		private string mstrAdded = "";

		internal CActionSettings(CAction objAction)
		{
			mobjAction = objAction;
		}

		public override PropertyDescriptorCollection GetProperties()
		{
			return GetProperties(null);
		}

		public override PropertyDescriptorCollection GetProperties(Attribute[] attributes)
		{
			List<PropertyDescriptor> lstRows = new List<PropertyDescriptor>();
			foreach (CProperty objProperty in mobjAction.ExtProp)
			{
				string strName = objProperty.Name;
				bool blnYesNo = objProperty.Value is bool;
				lstRows.Add(new CRow(strName, mstrCATEGORY_SETTINGS, blnYesNo ? typeof(bool) : typeof(string), () => blnYesNo ? mobjAction.ExtProp.Value(strName) : Convert.ToString(mobjAction.ExtProp.Value(strName)), objValue => mobjAction.ExtProp.SetValue(strName, objValue, true)));
			}
			lstRows.Add(new CRow(gstrADD_SETTING, mstrCATEGORY_SETTINGS, typeof(string), () => mstrAdded, objValue =>
			{
				string strName = Convert.ToString(objValue).Trim();
				if (strName != "" && !mobjAction.ExtProp.PropertyExists(strName))
				{
					mobjAction.ExtProp.SetValue(strName, "", true);
					mstrAdded = strName;
				}
			}));
			lstRows.Add(new CRow("Notes", mstrCATEGORY_ACTION, typeof(string), () => mobjAction.Notes, objValue => mobjAction.Notes = Convert.ToString(objValue)));
			lstRows.Add(new CRow("Color", mstrCATEGORY_ACTION, typeof(genmActionColors), () => mobjAction.Color, objValue => mobjAction.Color = (genmActionColors)objValue));
			return new PropertyDescriptorCollection(lstRows.ToArray());
		}

		public override object GetPropertyOwner(PropertyDescriptor pd)
		{
			return this;
		}

		/// <summary>One row: its name, category and type, read and written through the action.</summary>
		private class CRow : PropertyDescriptor
		{
			private readonly Type mtypValue;
			private readonly Func<object> mfncGet;
			private readonly Action<object> mactSet;

			internal CRow(string strName, string strCategory, Type typValue, Func<object> fncGet, Action<object> actSet) : base(strName, new Attribute[] { new CategoryAttribute(strCategory) })
			{
				mtypValue = typValue;
				mfncGet = fncGet;
				mactSet = actSet;
			}

			public override Type ComponentType => typeof(CActionSettings);
			public override bool IsReadOnly => false;
			public override Type PropertyType => mtypValue;
			public override bool CanResetValue(object component) => false;
			public override object GetValue(object component) => mfncGet();
			public override void ResetValue(object component) { }
			public override bool ShouldSerializeValue(object component) => false;

			public override void SetValue(object component, object value)
			{
				mactSet(value);
				OnValueChanged(component, EventArgs.Empty);
			}
		}
	}
}
