/*
 * A small on/off switch: a framed track whose knob sits left when off and right when on. A click
 * flips IsChecked; every change of IsChecked raises CheckedChanged.
 */
using System;
using Avalonia;
using Avalonia.Controls;
using Avalonia.Input;
using Avalonia.Layout;
using Avalonia.Media;

namespace ZentaLix.Controls;

public class CustomToggle : Border
{
    private readonly Border _knob;
    private bool _isChecked;

    public event EventHandler? CheckedChanged;

    public CustomToggle()
    {
        Width = 36;
        Height = 22;
        Padding = new Thickness(2);
        Cursor = new Cursor(StandardCursorType.Hand);
        _knob = new Border { Width = 14, Background = new SolidColorBrush(Color.FromRgb(50, 50, 50)) };
        Child = _knob;
        UpdateAppearance();
    }

    public bool IsChecked
    {
        get => _isChecked;
        set
        {
            // Setting the current value changes nothing and raises no event.
            if (_isChecked == value) return;
            _isChecked = value;
            UpdateAppearance();
            CheckedChanged?.Invoke(this, EventArgs.Empty);
        }
    }

    protected override void OnPointerPressed(PointerPressedEventArgs e)
    {
        base.OnPointerPressed(e);
        IsChecked = !IsChecked;
        e.Handled = true;
    }

    private void UpdateAppearance()
    {
        Background = _isChecked ? Brushes.White : new SolidColorBrush(Color.FromRgb(90, 90, 90));
        _knob.HorizontalAlignment = _isChecked ? HorizontalAlignment.Right : HorizontalAlignment.Left;
    }
}
