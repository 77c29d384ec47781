/*
 * The second display: a borderless window that MainWindow opens full screen on the chosen screen.
 * It shows the running time in the font, size and colour of the settings, centred or at the saved
 * position, over a background colour and an optional background image. The time is moved by
 * dragging it or with the arrow keys (Shift: 10 px), and its position is saved as
 * XPosition/YPosition; dragging also turns centring off through MainForm.DisableAlignCentre. A
 * message bar at the bottom shows the operator's message in the Message settings, flashing off,
 * 3 times, or continuously.
 */
using System;
using System.IO;
using Avalonia;
using Avalonia.Controls;
using Avalonia.Input;
using Avalonia.Layout;
using Avalonia.Media;
using Avalonia.Media.Imaging;
using Avalonia.Threading;
using ZentaLix.Services;

namespace ZentaLix.Views;

public class DisplayWindow : Window
{
    /// <summary>Font sizes are stored in points, like the Visual Basic program; Avalonia sizes are DIPs.</summary>
    private const double PointToDip = 96.0 / 72.0;

    internal readonly Panel RootPanel;
    internal readonly Image BackgroundImage;
    internal readonly TextBlock LabelTimer;
    internal readonly Border MessageBar;
    internal readonly TextBlock MessageLabel;

    private readonly DispatcherTimer _messageFlashTimer = new DispatcherTimer { Interval = TimeSpan.FromMilliseconds(500) };
    /// <summary>Toggles left before a "3 times" flash ends; -1 flashes until stopped.</summary>
    private int _messageFlashTicks;
    private int _messageFlashMode = -1;
    private DateTime _lastBackgroundImageWriteTime = DateTime.MinValue;

    private bool _dragging;
    private Point _dragStart;
    private Point _labelStart;

    public TimerSettingsManager Settings { get; set; } = null!;
    public MainWindow? MainForm { get; set; }

    public DisplayWindow()
    {
        Title = "FENVONEX▶Timer Display";
        WindowDecorations = WindowDecorations.None;
        ShowInTaskbar = false;
        Background = Brushes.Black;

        BackgroundImage = new Image
        {
            Stretch = Stretch.None,
            HorizontalAlignment = HorizontalAlignment.Center,
            VerticalAlignment = VerticalAlignment.Center
        };

        LabelTimer = new TextBlock
        {
            Text = "00:00:00",
            Foreground = Brushes.White,
            // A transparent background makes the whole box, not only the glyphs, a handle to drag.
            Background = Brushes.Transparent,
            Cursor = new Cursor(StandardCursorType.SizeAll)
        };
        ToolTip.SetTip(LabelTimer, "Drag with the mouse or use the arrow keys (Shift: faster) to move the timer");

        MessageLabel = new TextBlock
        {
            Tag = "noloc",
            TextWrapping = TextWrapping.Wrap,
            TextAlignment = TextAlignment.Center,
            HorizontalAlignment = HorizontalAlignment.Center
        };
        MessageBar = new Border
        {
            Padding = new Thickness(20d, 10d),
            HorizontalAlignment = HorizontalAlignment.Stretch,
            VerticalAlignment = VerticalAlignment.Bottom,
            IsVisible = false,
            Child = MessageLabel
        };

        RootPanel = new Panel();
        RootPanel.Children.Add(BackgroundImage);
        RootPanel.Children.Add(LabelTimer);
        RootPanel.Children.Add(MessageBar);
        Content = RootPanel;

        LabelTimer.PointerPressed += LabelTimer_PointerPressed;
        LabelTimer.PointerMoved += LabelTimer_PointerMoved;
        LabelTimer.PointerReleased += LabelTimer_PointerReleased;
        KeyDown += DisplayWindow_KeyDown;
        _messageFlashTimer.Tick += MessageFlashTimer_Tick;
        Closed += (_, _) => _messageFlashTimer.Stop();

        Loc.Attach(this);
    }

    /// <summary>Hidden and shown by MainWindow's blink timer when a countdown ends.</summary>
    public bool TimerVisible
    {
        get => LabelTimer.IsVisible;
        set => LabelTimer.IsVisible = value;
    }

    public void SetTimerText(string text) => LabelTimer.Text = text;

    /// <summary>
    /// Applies the timer font, size, colour and position, the background colour and image and the
    /// message style from the settings, as GoStreamTimer_Display does.
    /// </summary>
    public void FrissitTimerBeallitasokat()
    {
        LabelTimer.FontFamily = new FontFamily(Settings.FontFamily);
        LabelTimer.FontSize = Math.Max(1, Settings.FontSize) * PointToDip;
        LabelTimer.Foreground = new SolidColorBrush(Settings.FontColor);

        if (MainForm?.AlignCentre_aktiv ?? Settings.AlignCentre)
        {
            LabelTimer.HorizontalAlignment = HorizontalAlignment.Center;
            LabelTimer.VerticalAlignment = VerticalAlignment.Center;
            LabelTimer.Margin = default;
        }
        else
        {
            // These defaults apply when no position has been saved yet.
            PlaceLabel(new Point(Settings.GetInteger("XPosition", 660), Settings.GetInteger("YPosition", 470)));
        }

        Background = new SolidColorBrush(Settings.PictureBoxBackColor);
        UpdateBackgroundImage();

        MessageLabel.FontFamily = new FontFamily(Settings.MessageFontFamily);
        MessageLabel.FontSize = Math.Max(1, Settings.MessageFontSize) * PointToDip;
        MessageLabel.Foreground = new SolidColorBrush(Settings.MessageFontColor);
        MessageBar.Background = new SolidColorBrush(Settings.MessageBackColor);
        // A new flash mode takes effect at once; an unchanged one keeps the running flash.
        if (Settings.MessageFlashMode != _messageFlashMode) StartMessageFlash();
    }

    /// <summary>
    /// Loads the selected image when it is new or its file changed since the last load, so the
    /// refresh loop picks up an image that another program keeps rewriting; no image clears it.
    /// </summary>
    public void UpdateBackgroundImage()
    {
        try
        {
            string imagePath = Settings.SelectedImage;
            if (!string.IsNullOrEmpty(imagePath) && File.Exists(imagePath))
            {
                DateTime writeTime = File.GetLastWriteTime(imagePath);
                if (writeTime == _lastBackgroundImageWriteTime) return;
                // ReadWrite sharing lets another program keep writing the file.
                using (var fs = new FileStream(imagePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    var old = BackgroundImage.Source as IDisposable;
                    BackgroundImage.Source = new Bitmap(fs);
                    old?.Dispose();
                }
                _lastBackgroundImageWriteTime = writeTime;
            }
            else
            {
                (BackgroundImage.Source as IDisposable)?.Dispose();
                BackgroundImage.Source = null;
                _lastBackgroundImageWriteTime = DateTime.MinValue;
            }
        }
        catch (Exception)
        {
            // A file that cannot be read yet is tried again on the next refresh.
        }
    }

    /// <summary>Shows the message in the bar at the bottom, or hides the bar.</summary>
    public void SetMessage(string? text, bool visible)
    {
        MessageLabel.Text = text ?? "";
        MessageBar.IsVisible = visible && !string.IsNullOrWhiteSpace(text);
        StartMessageFlash();
    }

    /// <summary>Mode 0: steady, 1: 3 flashes after each show or update, 2: flashes continuously.</summary>
    private void StartMessageFlash()
    {
        _messageFlashTimer.Stop();
        MessageBar.Opacity = 1;
        _messageFlashMode = Settings.MessageFlashMode;
        _messageFlashTicks = _messageFlashMode == 1 ? 6 : -1;
        if (_messageFlashMode != 0 && MessageBar.IsVisible) _messageFlashTimer.Start();
    }

    private void MessageFlashTimer_Tick(object? sender, EventArgs e)
    {
        MessageBar.Opacity = MessageBar.Opacity > 0 ? 0 : 1;
        if (_messageFlashTicks > 0 && --_messageFlashTicks == 0)
        {
            _messageFlashTimer.Stop();
            MessageBar.Opacity = 1;
        }
    }

    /// <summary>Top-left of the time within the window, also while it is centred.</summary>
    internal Point LabelPosition => LabelTimer.HorizontalAlignment == HorizontalAlignment.Left
        ? new Point(LabelTimer.Margin.Left, LabelTimer.Margin.Top)
        : LabelTimer.Bounds.Position;

    private void PlaceLabel(Point p)
    {
        LabelTimer.HorizontalAlignment = HorizontalAlignment.Left;
        LabelTimer.VerticalAlignment = VerticalAlignment.Top;
        LabelTimer.Margin = new Thickness(p.X, p.Y, 0, 0);
    }

    private void SaveLabelPosition()
    {
        Point p = LabelPosition;
        Settings.SetInteger("XPosition", (int)Math.Round(p.X));
        Settings.SetInteger("YPosition", (int)Math.Round(p.Y));
        Settings.Save();
    }

    private void LabelTimer_PointerPressed(object? sender, PointerPressedEventArgs e)
    {
        if (!e.GetCurrentPoint(this).Properties.IsLeftButtonPressed) return;
        _dragging = true;
        _labelStart = LabelPosition;
        _dragStart = e.GetPosition(this);
        PlaceLabel(_labelStart);
        // Dragging turns centring off, so the next settings refresh keeps the dragged position.
        MainForm?.DisableAlignCentre();
        e.Pointer.Capture(LabelTimer);
        e.Handled = true;
    }

    private void LabelTimer_PointerMoved(object? sender, PointerEventArgs e)
    {
        if (!_dragging) return;
        PlaceLabel(_labelStart + (e.GetPosition(this) - _dragStart));
    }

    private void LabelTimer_PointerReleased(object? sender, PointerReleasedEventArgs e)
    {
        if (!_dragging) return;
        _dragging = false;
        e.Pointer.Capture(null);
        SaveLabelPosition();
    }

    private void DisplayWindow_KeyDown(object? sender, KeyEventArgs e)
    {
        double step = e.KeyModifiers.HasFlag(KeyModifiers.Shift) ? 10 : 1;
        Vector move;
        switch (e.Key)
        {
            case Key.Up: move = new Vector(0, -step); break;
            case Key.Down: move = new Vector(0, step); break;
            case Key.Left: move = new Vector(-step, 0); break;
            case Key.Right: move = new Vector(step, 0); break;
            // Other keys are left unhandled.
            default: return;
        }
        PlaceLabel(LabelPosition + move);
        SaveLabelPosition();
        e.Handled = true;
    }
}
