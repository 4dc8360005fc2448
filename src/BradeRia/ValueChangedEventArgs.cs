/*
 * Event data carrying a color in NewValue, set at construction.
 */
using System;
using System.Drawing;

public class ValueChangedEventArgs : EventArgs
{
	public Color NewValue { get; set; }

	public ValueChangedEventArgs(Color newValue)
	{
		NewValue = newValue;
	}
}
