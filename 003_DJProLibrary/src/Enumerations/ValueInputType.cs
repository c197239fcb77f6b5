namespace DJProLibrary.Enumerations;

/// <summary>
/// Input control kinds: plain text, autocomplete text, or single or multiple selection list.
/// </summary>
public enum ValueInputType
{
	TextBox,
	TextBoxWithAutocomplete,
	SingleSelectionList,
	MultipleSelectionList
}
