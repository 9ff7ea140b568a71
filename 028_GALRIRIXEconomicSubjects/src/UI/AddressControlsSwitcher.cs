/*
 * Keeps several address controls in step through one FullDefAddressed buffer. Edits flow from the
 * active control into the buffer when the active control changes or DataSave runs, and every bound
 * control reloads from the buffer.
 */
namespace GALRIRIX.Economic.Subjects.UI
{
	using System.Windows.Forms;
	using GALRIRIX.Economic.Subjects;
	using GALRIRIX.Economic.Subjects.Mock;

	public class AddressControlsSwitcher
	{
		private FullDefAddressed feeder = new FullDefAddressed();

		private IAddressesControl[] _ControlsBind;
		public IAddressesControl ActiveControl
		{
			set
			{
				// The outgoing control's edits are saved before the swap, then all bound controls
				// reload so they show the same data.
				SaveActiveControlIfAny();
				_ActiveControl = value;
				LoadToActiveControl();
			}
			get
			{
				return _ActiveControl;
			}
		}
		private IAddressesControl _ActiveControl;

		public void Bind(IAddressesControl[] controls)
		{
			_ControlsBind = controls;
			// The first control becomes active; Bind must precede DataLoad because loading walks
			// the bound array.
			ActiveControl = controls[0];
		}
		public void Bind(IAddressesControl ctrl1, IAddressesControl ctrl2)
		{
			Bind(new IAddressesControl[]{ctrl1, ctrl2});
		}

		public void DataLoad(IFullDefNotifyAddressed daddressed)
		{
			AddressUtil.CopyFromTo(daddressed, feeder);
			LoadToActiveControl();
		}
		private void SaveActiveControlIfAny()
		{
			if (_ActiveControl != null)
				_ActiveControl.DataSave(feeder);
		}
		private void LoadToActiveControl()
		{
			// Every bound control is loaded, not only the active one.
			foreach (IAddressesControl ctrl in _ControlsBind)
				ctrl.DataLoad(feeder);
		}
		public void DataSave(IFullDefNotifyAddressed daddressed)
		{
			// The active control is saved first so its latest edits reach daddressed.
			SaveActiveControlIfAny();
			AddressUtil.CopyFromTo(feeder, daddressed);
		}
	}
}
