/*
 * View model for a single-value input prompt: it holds the prompt text, the entered string and a
 * caller-supplied validation delegate registered with the MvvmValidation validator. Each change to
 * InputStr reruns that rule and copies its outcome into IsValid before raising the change
 * notification, so bindings see the new validity together with the new text.
 */
using System;
using MvvmValidation;

namespace Cimiratkitolto.Gui.ViewModel
{
	internal class AdatBekeresViewModel : ViewModelBase
	{
		private bool _isValid = true;
		private readonly string _dialogTitle;
		private bool? _dialogResult;
		private string _inputStr;
		private string _prompt;

		public AdatBekeresViewModel(string prompt, string defaultValue, Func<string, RuleResult> validateDelegate)
			: this(prompt, defaultValue, validateDelegate, string.Empty, false, 32)
		{

		}

		public AdatBekeresViewModel(string prompt, string defaultValue, Func<string, RuleResult> validateDelegate, string dialogTitle, bool pIsSelectText, int pMaxLength)
			: base(false)
		{
			_prompt = prompt;
			_inputStr = defaultValue;

			// The rule runs only when InputStr is set to a different value; the constructor stores
			// defaultValue straight into the field, so IsValid starts true even if that default
			// would fail the delegate.
			Validator.AddRule(() => InputStr, () => validateDelegate(InputStr));
			_dialogTitle = dialogTitle;
			IsSelectText = pIsSelectText;
			MaxLength = pMaxLength;
		}

		public int MaxLength { get; set; }

		public bool IsValid
		{
			get { return _isValid; }
			set
			{
				if (_isValid != value)
				{
					_isValid = value;
					OnPropertyChanged("IsValid");
				}
			}
		}

		public bool? DialogResult
		{
			get { return _dialogResult; }
			set
			{
				if (_dialogResult != value)
				{
					_dialogResult = value;
					OnPropertyChanged("DialogResult");
				}
			}
		}

		public bool IsSelectText { get; set; }

		public string Prompt
		{
			get { return _prompt; }
			set
			{
				if (_prompt != value)
				{
					_prompt = value;
					OnPropertyChanged("Prompt");
				}
			}
		}

		public string InputStr
		{
			get { return _inputStr; }
			set
			{
				if (_inputStr != value)
				{
					_inputStr = value;
					var result = Validator.Validate(() => InputStr);
					IsValid = result.IsValid;
					OnPropertyChanged("InputStr");
				}
			}
		}

		public string DialogTitle
		{
			get { return _dialogTitle; }
		}
	}
}
