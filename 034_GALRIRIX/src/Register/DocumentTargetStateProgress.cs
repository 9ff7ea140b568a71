/*
 * Stacks one DocumentTargetState row per stage value, keyed by that value in a Hashtable, and
 * gives per-stage access to each row's date, state and read-only flag. DataLoad must run first
 * because every other member reads stateCollection. Validation and handler wiring are passed on to
 * each row, and Changed combines the rows' flags with the result of the last validation.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Register
{
	public class DocumentTargetStateProgress : System.Windows.Forms.UserControl
	{

		Hashtable stateCollection;
        public bool Changed
        {
            get
            {
                bool changed = false;
                foreach(DocumentTargetState state in stateCollection.Values)
                {
                    changed |= state.Changed;
                }
                return changed && firstValidated;
            }
        }

        /// <summary>
        /// Starts true, so Changed can be true before any validation; afterwards it mirrors the
        /// last validation result.
        /// </summary>
        bool firstValidated = true;

		public DocumentTargetStateProgress()
		{
			// This call is required by the Windows.Forms Form Designer.
			InitializeComponent();
		}
		
		private void InitializeComponent()
		{
			// 
			// DocumentTargetStateProgress
			// 
			this.Name = "DocumentTargetStateProgress";
			this.Size = new System.Drawing.Size(256, 272);			
		}

		public void DataLoad(DocumentTargetStates[] states)
		{
			int counter = 0;

			stateCollection = new Hashtable();
			foreach(DocumentTargetStates state in states)
			{
				DocumentTargetState stateProgress = new DocumentTargetState();

				// Each row starts unchecked with DateTime.MinValue before its caption is set from
				// the stage's description.
				stateProgress.DataLoad(DateTime.MinValue, false);
				stateProgress.Text = GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetDescription(state);
				Controls.Add(stateProgress);
				// The first row sits at 0 and later ones at index times 28; three stages give tops
				// 0, 28, 56 and a height of 84.
				stateProgress.Top = counter == 0 ? (counter++)*24 : (counter++) * 28;
				stateProgress.Width = Width;
				stateProgress.Tag = state;
				// Hashtable.Add throws on a repeated stage, after that row was already added to
				// Controls.
				stateCollection.Add(state, stateProgress);
			}

			Height = 28*counter;
		}

		public DateTime GetDate(DocumentTargetStates stateType)
		{
			// The Hashtable indexer gives null for an unknown stage, so such stages read as
			// MinValue here and false in GetState.
			object tmp = stateCollection[stateType];
			DateTime res = DateTime.MinValue;
			if(tmp != null)
			{
				DocumentTargetState dtState = (DocumentTargetState)tmp;
				res = dtState.Date;
			}
			return res;
		}

		public bool SetDate(DocumentTargetStates stateType, DateTime dateValue)
		{
			object tmp = stateCollection[stateType]; 
			bool res = false;
			if(tmp != null)
			{
				DocumentTargetState dtState = (DocumentTargetState)tmp;
				dtState.Date = dateValue;
				res = true;
			}
			return res;
		}

		public bool GetState(DocumentTargetStates stateType)
		{
			object tmp = stateCollection[stateType]; 
			bool res = false;
			if(tmp != null)
			{
				DocumentTargetState dtState = (DocumentTargetState)tmp;
				res = dtState.State;
			}
			return res;
		}

		public void SetReadOnly(DocumentTargetStates[] stateTypes, bool readOnly)
		{
			object tmp;
			DocumentTargetState dtState;
			foreach(DocumentTargetStates stateType in stateTypes)
			{
				tmp = stateCollection[stateType]; 
				if(tmp != null)
				{
					dtState = (DocumentTargetState)tmp;
					dtState.ReadOnly = readOnly;
				}
			}
		}

		public void InitializeValidation(EventHandler handler)
		{
			foreach(DocumentTargetState dtState in stateCollection.Values)
			{
				dtState.InitializeValidation(handler);
			}
		}

		public void ValidateControls(GALRIRIX.Common.ValidationContext m_Validator)
		{
			foreach(DocumentTargetState dtState in stateCollection.Values)
			{
				dtState.ValidateControls(m_Validator);
			}
			// Runs after every row is validated, so a failed pass hides all row changes from
			// Changed.
			firstValidated = m_Validator.Validated;
		}
	}
}
