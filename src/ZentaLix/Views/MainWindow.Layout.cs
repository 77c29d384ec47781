/*
 * Builds the whole main window in code: InitializeLayout creates every control, stacks them top to
 * bottom in one StackPanel, and keeps the controls the rest of the class needs in internal fields.
 * Each kept control also passes through Named, which sets its Name and registers it in a
 * NameScope. That scope is attached to the window and completed only after the last row is built,
 * so lookups by name return the same instances the fields hold. Small static factories give
 * repeated pieces (mode radio buttons, arrow buttons, screen-like borders, status marks) a shared
 * size, style class and tooltip.
 */
using System;
using Avalonia;
using Avalonia.Controls;
using Avalonia.Controls.Shapes;
using Avalonia.Input;
using Avalonia.Layout;
using Avalonia.Media;
using Avalonia.Media.Immutable;
using Avalonia.Platform;

namespace ZentaLix.Views;

public partial class MainWindow : Window
{
    /// <summary>
    /// Colours are packed ARGB, with alpha in the top byte; this one colours the text of the
    /// screen-like readouts (main display, Excel title, addresses).
    /// </summary>
    private const uint ScreenTextColor = 0xFF4ADE80u;
    /// <summary>
    /// Opaque red, the starting background of both status marks, matching their "Red: not
    /// available" tooltips.
    /// </summary>
    private const uint StatusOffColor = 0xFFFF0000u;
    /// <summary>
    /// The alpha byte is zero, so a brush of this colour paints nothing while still counting as a
    /// background or fill.
    /// </summary>
    private const uint TransparentWhite = 0x00FFFFFFu;

    /// <summary>
    /// Declared non-null with null! but assigned only inside InitializeLayout, so any of these
    /// fields read before that call is null.
    /// </summary>
    internal StackPanel RootPanel = null!;
    internal Border BorderDisplayTimer = null!;
    internal TextBlock TextboxDisplayTimer = null!;

    /// <summary>
    /// The Inc and Dec buttons sit above and below TextBoxTimer in a 3x3 grid, with one column each
    /// for hours, minutes and seconds.
    /// </summary>
    internal RadioButton RadioButtonTimer = null!;
    internal Button ButtonHHInc = null!;
    internal Button ButtonMMInc = null!;
    internal Button ButtonSSInc = null!;
    internal Border BorderTimer = null!;
    internal TextBlock TextBoxTimer = null!;
    internal Button ButtonHHDec = null!;
    internal Button ButtonMMDec = null!;
    internal Button ButtonSSDec = null!;

    internal RadioButton RadioButtonStopper = null!;

    /// <summary>
    /// Same layout as the timer group; the 2 suffix tells the countdown-to controls apart from the
    /// timer ones.
    /// </summary>
    internal RadioButton RadioButtonCountdownTo = null!;
    internal Button ButtonHHInc2 = null!;
    internal Button ButtonMMInc2 = null!;
    internal Button ButtonSSInc2 = null!;
    internal Border BorderCountdownTo = null!;
    internal TextBlock TextBoxCountdownTo = null!;
    internal Button ButtonHHDec2 = null!;
    internal Button ButtonMMDec2 = null!;
    internal Button ButtonSSDec2 = null!;

    internal RadioButton RadioButtonTime = null!;
    internal Border BorderExactTime = null!;
    internal TextBlock TextBoxExactTime = null!;

    internal Button XlsxPrev = null!;
    internal Border BorderExcelTitle = null!;
    internal TextBlock LabelExcelTitle = null!;
    internal Button XlsxNext = null!;

    internal Button KijelzoButton = null!;
    internal Button KepernyoEllenorzes = null!;
    internal ComboBox KepernyoValasztoCombo = null!;

    internal Button ButtonStartTimer = null!;
    internal Button ButtonPauseTimer = null!;
    internal Button ButtonStopTimer = null!;

    internal TextBox TextBoxMessage = null!;
    internal Button ButtonMessageShow = null!;
    internal Button ButtonMessageHide = null!;

    internal Button ButtonSettings = null!;
    internal Button ButtonHelp = null!;

    /// <summary>
    /// Both status rows start hidden (see StatusRow), and the marks inside them start red.
    /// </summary>
    internal Grid RowTitlerStatus = null!;
    internal Border BorderTitlerStatus = null!;
    internal TextBlock TitlerStatusText = null!;
    internal Border BorderTitlerIP = null!;
    internal TextBlock TitlerIPlabel = null!;

    internal Grid RowVmixStatus = null!;
    internal TextBlock LabelVmix = null!;
    internal Border TextBoxvMix = null!;
    internal TextBlock TextBoxvMixText = null!;
    internal Border BorderIP = null!;
    internal TextBlock IPlabel = null!;

    /// <summary>
    /// Must run before any field is used. Each RootPanel.Children.Add appends one band, so the
    /// order of those calls is the on-screen order from top to bottom. Every named control has to
    /// be created before the closing Complete call, with a name not already used in the scope.
    /// </summary>
    private void InitializeLayout()
    {
        var scope = new NameScope();

        // Width is fixed and resizing is off, while SizeToContent.Height refits the height
        // whenever content changes, for example when a hidden status row becomes visible.
        Width = 360d;
        SizeToContent = SizeToContent.Height;
        CanResize = false;
        // The icon is read from the application's embedded avares assets; opening throws if that
        // asset is not packaged.
        Icon = new WindowIcon(AssetLoader.Open(new Uri("avares://ZentaLix/Assets/qualeto-icon-256x256.ico")));
        Title = "VU Timer";

        // A transparent background, unlike no background, makes the gaps between bands
        // hit-testable, so pointer input over them reaches the panel.
        RootPanel = Named(scope, "RootPanel", new StackPanel
        {
            Margin = new Thickness(12d, 10d, 12d, 12d),
            Spacing = 8d,
            Background = new ImmutableSolidColorBrush(TransparentWhite)
        });
        Content = RootPanel;

        // Main timer display
        TextboxDisplayTimer = Named(scope, "TextboxDisplayTimer", new TextBlock
        {
            Text = "00:00:00",
            FontSize = 48d,
            Foreground = new ImmutableSolidColorBrush(ScreenTextColor),
            HorizontalAlignment = HorizontalAlignment.Center,
            VerticalAlignment = VerticalAlignment.Center
        });
        // A local Background outranks any Background set by a style for the "screen" class, so the
        // main readout keeps this dark fill.
        BorderDisplayTimer = Named(scope, "BorderDisplayTimer", new Border
        {
            Height = 72d,
            Background = new ImmutableSolidColorBrush(0xFF05070Cu),
            Child = TextboxDisplayTimer
        });
        BorderDisplayTimer.Classes.Add("screen");
        ToolTip.SetTip(BorderDisplayTimer, "Current timer value\nScroll: ±1 second | Ctrl+Scroll: ±1 minute | Shift+Scroll: ±1 hour\nRight click: Start / Pause");
        RootPanel.Children.Add(BorderDisplayTimer);

        // Timer mode
        RadioButtonTimer = ModeRadioButton(scope, "RadioButtonTimer", "Timer", "Countdown from the time set on the right");
        // Timer is the mode selected at start-up.
        RadioButtonTimer.IsChecked = true;

        // Arrow buttons take (row, column): row 0 is above the readout and row 2 below; column 0
        // is hours, 1 minutes, 2 seconds.
        ButtonHHInc = ArrowButton(scope, "ButtonHHInc", 0, 0, "▲", "Timer: +1 hour");
        ButtonMMInc = ArrowButton(scope, "ButtonMMInc", 0, 1, "▲", "Timer: +1 minute");
        ButtonSSInc = ArrowButton(scope, "ButtonSSInc", 0, 2, "▲", "Timer: +1 second");
        TextBoxTimer = TimeText(scope, "TextBoxTimer");
        BorderTimer = ScreenBorder(scope, "BorderTimer", 44d, "Countdown start value\nScroll: ±1 second | Ctrl+Scroll: ±1 minute | Shift+Scroll: ±1 hour", TextBoxTimer);
        // The readout sits in the middle row and spans all three columns, so it is as wide as the
        // three arrow columns together.
        Grid.SetRow(BorderTimer, 1);
        Grid.SetColumnSpan(BorderTimer, 3);
        ButtonHHDec = ArrowButton(scope, "ButtonHHDec", 2, 0, "▼", "Timer: -1 hour");
        ButtonMMDec = ArrowButton(scope, "ButtonMMDec", 2, 1, "▼", "Timer: -1 minute");
        ButtonSSDec = ArrowButton(scope, "ButtonSSDec", 2, 2, "▼", "Timer: -1 second");

        // Placed in column 1 of timerRow, which is fixed at 156, so each of the three equal star
        // columns gets 52.
        var timerSetter = new Grid
        {
            ColumnDefinitions = new ColumnDefinitions("*,*,*"),
            RowDefinitions = new RowDefinitions("Auto,Auto,Auto")
        };
        Grid.SetColumn(timerSetter, 1);
        timerSetter.Children.Add(ButtonHHInc);
        timerSetter.Children.Add(ButtonMMInc);
        timerSetter.Children.Add(ButtonSSInc);
        timerSetter.Children.Add(BorderTimer);
        timerSetter.Children.Add(ButtonHHDec);
        timerSetter.Children.Add(ButtonMMDec);
        timerSetter.Children.Add(ButtonSSDec);

        // Column 0 gives the remaining width to the radio button, which stays in the default
        // column 0.
        var timerRow = new Grid { ColumnDefinitions = new ColumnDefinitions("*,156") };
        timerRow.Children.Add(RadioButtonTimer);
        timerRow.Children.Add(timerSetter);
        // PanelBorder only wraps the row and tags it; the padding is chosen per band.
        RootPanel.Children.Add(PanelBorder(new Thickness(10d, 6d, 10d, 6d), timerRow));

        // Stopwatch mode
        RadioButtonStopper = ModeRadioButton(scope, "RadioButtonStopper", "Stopwatch", "Count up from 00:00:00");
        // Stopwatch has no start value to set, so its band holds only the radio button.
        RootPanel.Children.Add(PanelBorder(new Thickness(10d, 6d, 10d, 6d), RadioButtonStopper));

        // Countdown to a time of day
        RadioButtonCountdownTo = ModeRadioButton(scope, "RadioButtonCountdownTo", "Countdown to", "Countdown to the time of day set on the right");

        // Mirrors the timer setter with its own controls, since one control can have only one
        // parent.
        ButtonHHInc2 = ArrowButton(scope, "ButtonHHInc2", 0, 0, "▲", "Countdown to: +1 hour");
        ButtonMMInc2 = ArrowButton(scope, "ButtonMMInc2", 0, 1, "▲", "Countdown to: +1 minute");
        ButtonSSInc2 = ArrowButton(scope, "ButtonSSInc2", 0, 2, "▲", "Countdown to: +1 second");
        TextBoxCountdownTo = TimeText(scope, "TextBoxCountdownTo");
        BorderCountdownTo = ScreenBorder(scope, "BorderCountdownTo", 44d, "Target time of day\nScroll: ±1 second | Ctrl+Scroll: ±1 minute | Shift+Scroll: ±1 hour", TextBoxCountdownTo);
        Grid.SetRow(BorderCountdownTo, 1);
        Grid.SetColumnSpan(BorderCountdownTo, 3);
        ButtonHHDec2 = ArrowButton(scope, "ButtonHHDec2", 2, 0, "▼", "Countdown to: -1 hour");
        ButtonMMDec2 = ArrowButton(scope, "ButtonMMDec2", 2, 1, "▼", "Countdown to: -1 minute");
        ButtonSSDec2 = ArrowButton(scope, "ButtonSSDec2", 2, 2, "▼", "Countdown to: -1 second");

        var countdownSetter = new Grid
        {
            ColumnDefinitions = new ColumnDefinitions("*,*,*"),
            RowDefinitions = new RowDefinitions("Auto,Auto,Auto")
        };
        Grid.SetColumn(countdownSetter, 1);
        countdownSetter.Children.Add(ButtonHHInc2);
        countdownSetter.Children.Add(ButtonMMInc2);
        countdownSetter.Children.Add(ButtonSSInc2);
        countdownSetter.Children.Add(BorderCountdownTo);
        countdownSetter.Children.Add(ButtonHHDec2);
        countdownSetter.Children.Add(ButtonMMDec2);
        countdownSetter.Children.Add(ButtonSSDec2);

        var countdownRow = new Grid { ColumnDefinitions = new ColumnDefinitions("*,156") };
        countdownRow.Children.Add(RadioButtonCountdownTo);
        countdownRow.Children.Add(countdownSetter);
        RootPanel.Children.Add(PanelBorder(new Thickness(10d, 6d, 10d, 6d), countdownRow));

        // Exact time mode
        RadioButtonTime = ModeRadioButton(scope, "RadioButtonTime", "Exact time", "Show the current time of day");
        TextBoxExactTime = TimeText(scope, "TextBoxExactTime");
        BorderExactTime = ScreenBorder(scope, "BorderExactTime", 44d, "Current time of day", TextBoxExactTime);
        // With no arrows, the readout goes straight into column 1 and lines up with the 156-wide
        // setters above.
        Grid.SetColumn(BorderExactTime, 1);

        var exactTimeRow = new Grid { ColumnDefinitions = new ColumnDefinitions("*,156") };
        exactTimeRow.Children.Add(RadioButtonTime);
        exactTimeRow.Children.Add(BorderExactTime);
        RootPanel.Children.Add(PanelBorder(new Thickness(10d, 6d, 10d, 6d), exactTimeRow));

        // Excel row navigation
        XlsxPrev = Named(scope, "XlsxPrev", new Button
        {
            Content = "◀",
            HorizontalAlignment = HorizontalAlignment.Left
        });
        Grid.SetColumn(XlsxPrev, 0);
        // The xlsxNav class lets styles target only the two row-navigation buttons.
        XlsxPrev.Classes.Add("xlsxNav");
        ToolTip.SetTip(XlsxPrev, "Previous Excel row");

        // Ellipsis trimming keeps a long title inside the middle column instead of pushing the
        // arrow buttons out.
        LabelExcelTitle = Named(scope, "LabelExcelTitle", new TextBlock
        {
            Text = "click to load Excel",
            FontSize = 15d,
            Foreground = new ImmutableSolidColorBrush(ScreenTextColor),
            TextTrimming = TextTrimming.CharacterEllipsis,
            HorizontalAlignment = HorizontalAlignment.Center,
            VerticalAlignment = VerticalAlignment.Center
        });
        // A height of 30 makes this strip lower than the 44-high mode readouts.
        BorderExcelTitle = ScreenBorder(scope, "BorderExcelTitle", 30d, "Click: new Excel | Shift+Click: Reload | Wheel: Change data", LabelExcelTitle);
        Grid.SetColumn(BorderExcelTitle, 1);
        // The hand cursor marks this Border as clickable, even though it is not a button.
        BorderExcelTitle.Cursor = new Cursor(StandardCursorType.Hand);

        XlsxNext = Named(scope, "XlsxNext", new Button
        {
            Content = "▶",
            HorizontalAlignment = HorizontalAlignment.Right
        });
        Grid.SetColumn(XlsxNext, 2);
        XlsxNext.Classes.Add("xlsxNav");
        ToolTip.SetTip(XlsxNext, "Next Excel row");

        // The Auto columns size to the two arrow buttons, and the star column gives the title all
        // the remaining width.
        var excelRow = new Grid
        {
            ColumnDefinitions = new ColumnDefinitions("Auto,*,Auto"),
            ColumnSpacing = 6d
        };
        excelRow.Children.Add(XlsxPrev);
        excelRow.Children.Add(BorderExcelTitle);
        excelRow.Children.Add(XlsxNext);
        RootPanel.Children.Add(excelRow);

        // Display selection
        KijelzoButton = Named(scope, "KijelzoButton", new Button
        {
            Content = "Display",
            FontWeight = FontWeight.Bold,
            HorizontalAlignment = HorizontalAlignment.Stretch
        });
        Grid.SetColumn(KijelzoButton, 0);
        ToolTip.SetTip(KijelzoButton, "Open / close the timer on the selected display");

        KepernyoEllenorzes = Named(scope, "KepernyoEllenorzes", new Button
        {
            Content = "Identify",
            HorizontalAlignment = HorizontalAlignment.Stretch
        });
        Grid.SetColumn(KepernyoEllenorzes, 1);
        ToolTip.SetTip(KepernyoEllenorzes, "Show the number of each display for 2 seconds");

        KepernyoValasztoCombo = Named(scope, "KepernyoValasztoCombo", new ComboBox
        {
            HorizontalAlignment = HorizontalAlignment.Stretch
        });
        Grid.SetColumn(KepernyoValasztoCombo, 2);
        ToolTip.SetTip(KepernyoValasztoCombo, "Select the display for the timer");

        // Three equal star columns split the row between Display, Identify and the display picker.
        var displayRow = new Grid
        {
            ColumnDefinitions = new ColumnDefinitions("*,*,*"),
            ColumnSpacing = 6d
        };
        displayRow.Children.Add(KijelzoButton);
        displayRow.Children.Add(KepernyoEllenorzes);
        displayRow.Children.Add(KepernyoValasztoCombo);
        RootPanel.Children.Add(displayRow);

        // Start / pause / stop
        ButtonStartTimer = ControlButton(scope, "ButtonStartTimer", 0, "Start", "Start the timer (Space / right click)");
        ButtonPauseTimer = ControlButton(scope, "ButtonPauseTimer", 1, "Pause", "Pause the timer (Space / right click)");
        ButtonStopTimer = ControlButton(scope, "ButtonStopTimer", 2, "Stop", "Stop and reset the timer");

        var controlRow = new Grid
        {
            ColumnDefinitions = new ColumnDefinitions("*,*,*"),
            ColumnSpacing = 6d,
            Margin = new Thickness(0d, 4d, 0d, 0d)
        };
        controlRow.Children.Add(ButtonStartTimer);
        controlRow.Children.Add(ButtonPauseTimer);
        controlRow.Children.Add(ButtonStopTimer);
        RootPanel.Children.Add(controlRow);

        // Message for the second display
        var messageLabel = new TextBlock
        {
            Text = "Message",
            FontSize = 13d
        };
        messageLabel.Classes.Add("muted");
        ToolTip.SetTip(messageLabel, "Message shown at the bottom of the second display");

        TextBoxMessage = Named(scope, "TextBoxMessage", new TextBox
        {
            PlaceholderText = "Type a message..."
        });
        ToolTip.SetTip(TextBoxMessage, "Message text\nEnter: show / update | Esc: hide");

        ButtonMessageShow = Named(scope, "ButtonMessageShow", new Button
        {
            Content = "Show",
            HorizontalAlignment = HorizontalAlignment.Stretch
        });
        Grid.SetColumn(ButtonMessageShow, 0);
        ToolTip.SetTip(ButtonMessageShow, "Show or update the message on the second display (Enter)");

        // Hide starts disabled, so only Show can be used at start-up.
        ButtonMessageHide = Named(scope, "ButtonMessageHide", new Button
        {
            Content = "Hide",
            HorizontalAlignment = HorizontalAlignment.Stretch,
            IsEnabled = false
        });
        Grid.SetColumn(ButtonMessageHide, 1);
        ToolTip.SetTip(ButtonMessageHide, "Hide the message from the second display (Esc)");

        var messageButtons = new Grid
        {
            ColumnDefinitions = new ColumnDefinitions("*,*"),
            ColumnSpacing = 6d
        };
        messageButtons.Children.Add(ButtonMessageShow);
        messageButtons.Children.Add(ButtonMessageHide);

        var messagePanel = new StackPanel { Spacing = 6d };
        messagePanel.Children.Add(messageLabel);
        messagePanel.Children.Add(TextBoxMessage);
        messagePanel.Children.Add(messageButtons);
        RootPanel.Children.Add(PanelBorder(new Thickness(10d, 8d, 10d, 8d), messagePanel));

        // Settings and help
        ButtonSettings = Named(scope, "ButtonSettings", new Button
        {
            Content = "Settings",
            HorizontalAlignment = HorizontalAlignment.Stretch
        });
        Grid.SetColumn(ButtonSettings, 0);
        ToolTip.SetTip(ButtonSettings, "Open the settings window");

        // The help glyph is drawn from two paths in a 16x16 box: an open curve stroked for the
        // hook and a filled circle for the dot.
        var questionCurve = new Path
        {
            StrokeThickness = 1.7d,
            StrokeLineCap = PenLineCap.Round,
            Fill = new ImmutableSolidColorBrush(TransparentWhite),
            Data = Geometry.Parse("M4.6,5.7 C4.6,3.5 7.2,2.6 8.8,3.8 C10.3,4.9 9.9,6.7 8.6,7.7 C7.8,8.3 7.6,8.8 7.6,10.1")
        };
        // Binding to the ButtonForeground resource instead of a fixed brush makes the stroke
        // follow whatever that key resolves to from the control's place in the tree, including
        // theme changes.
        questionCurve.Bind(Shape.StrokeProperty, questionCurve.GetResourceObservable("ButtonForeground"));

        // Two half-circle arcs of radius 1.05, from y 11.5 to 13.6 and back, close a circle 2.1
        // wide centred at (7.6, 12.55), just below where the curve ends at (7.6, 10.1).
        var questionDot = new Path
        {
            Data = Geometry.Parse("M7.6,11.5 A1.05,1.05 0 1 1 7.6,13.6 A1.05,1.05 0 1 1 7.6,11.5 Z")
        };
        // The dot takes the same resource as its fill, so the curve and the dot always share one
        // colour.
        questionDot.Bind(Shape.FillProperty, questionDot.GetResourceObservable("ButtonForeground"));

        var helpIcon = new Grid
        {
            Width = 16d,
            Height = 16d
        };
        helpIcon.Children.Add(questionCurve);
        helpIcon.Children.Add(questionDot);

        // A width of 36, zero padding and centred content keep the 16x16 icon in the middle; the
        // Auto column of settingsRow gives the button exactly that width, and Settings takes the
        // rest.
        ButtonHelp = Named(scope, "ButtonHelp", new Button
        {
            Width = 36d,
            Padding = new Thickness(0d),
            HorizontalContentAlignment = HorizontalAlignment.Center,
            VerticalContentAlignment = VerticalAlignment.Center,
            Content = helpIcon
        });
        Grid.SetColumn(ButtonHelp, 1);
        ToolTip.SetTip(ButtonHelp, "User manual");

        var settingsRow = new Grid
        {
            ColumnDefinitions = new ColumnDefinitions("*,Auto"),
            ColumnSpacing = 6d
        };
        settingsRow.Children.Add(ButtonSettings);
        settingsRow.Children.Add(ButtonHelp);
        RootPanel.Children.Add(settingsRow);

        // VU Titler status
        var titlerLabel = new TextBlock
        {
            Text = "VU Titler",
            FontSize = 13d,
            VerticalAlignment = VerticalAlignment.Center
        };
        // The label goes in column 1, StatusMark puts the mark in column 0 and AddressBorder puts
        // the address in column 3, so the order across is mark, label, gap, address.
        Grid.SetColumn(titlerLabel, 1);
        ToolTip.SetTip(titlerLabel, "VU Titler connection status");

        TitlerStatusText = StatusMarkText(scope, "TitlerStatusText");
        BorderTitlerStatus = StatusMark(scope, "BorderTitlerStatus", "Red: VU Titler is not available | Green: VU Titler is connected", TitlerStatusText);

        TitlerIPlabel = AddressText(scope, "TitlerIPlabel");
        BorderTitlerIP = AddressBorder(scope, "BorderTitlerIP", "Click: copy the VU Titler web panel URL | Shift+Click: copy the /json URL\nCtrl+Click: copy and open the /RemoteTemplates page in browser (only when VU Titler is connected)", TitlerIPlabel);

        // StatusRow builds an unnamed grid, so this row is registered through Named here.
        RowTitlerStatus = Named(scope, "RowTitlerStatus", StatusRow());
        RowTitlerStatus.Children.Add(titlerLabel);
        RowTitlerStatus.Children.Add(BorderTitlerStatus);
        RowTitlerStatus.Children.Add(BorderTitlerIP);
        RootPanel.Children.Add(RowTitlerStatus);

        // vMix status
        LabelVmix = Named(scope, "LabelVmix", new TextBlock
        {
            Text = "vMix",
            FontSize = 13d,
            VerticalAlignment = VerticalAlignment.Center
        });
        Grid.SetColumn(LabelVmix, 1);
        ToolTip.SetTip(LabelVmix, "vMix connection status");

        TextBoxvMixText = StatusMarkText(scope, "TextBoxvMixText");
        TextBoxvMix = StatusMark(scope, "TextBoxvMix", "Red: vMix is not available | Green: vMix is connected", TextBoxvMixText);

        IPlabel = AddressText(scope, "IPlabel");
        BorderIP = AddressBorder(scope, "BorderIP", "Click: copy vMix URL | Shift+Click: copy API URL\nCtrl+Click: copy and open in browser (only when vMix is connected)", IPlabel);

        RowVmixStatus = Named(scope, "RowVmixStatus", StatusRow());
        RowVmixStatus.Children.Add(LabelVmix);
        RowVmixStatus.Children.Add(TextBoxvMix);
        RowVmixStatus.Children.Add(BorderIP);
        RootPanel.Children.Add(RowVmixStatus);

        // Attaching makes this the window's name scope, and Complete closes it to further
        // registrations, so this pair must stay last.
        NameScope.SetNameScope(this, scope);
        scope.Complete();
    }

    /// <summary>
    /// Returns the same instance it was given, so object initialisers and later setters act on the
    /// registered control. Registering a different control under a name that is already taken
    /// raises an error.
    /// </summary>
    private static T Named<T>(NameScope scope, string name, T control) where T : Control
    {
        control.Name = name;
        scope.Register(name, control);
        return control;
    }

    /// <summary>
    /// An unnamed wrapper; the "panel" class gives every mode band and the message band a shared
    /// style.
    /// </summary>
    private static Border PanelBorder(Thickness padding, Control child)
    {
        var border = new Border
        {
            Padding = padding,
            Child = child
        };
        border.Classes.Add("panel");
        return border;
    }

    /// <summary>
    /// Shared by the smaller readouts. Only the height varies, 44 for time readouts and 30 for the
    /// Excel title, while the "screen" class supplies the rest of the look.
    /// </summary>
    private static Border ScreenBorder(NameScope scope, string name, double height, string tip, Control child)
    {
        var border = Named(scope, name, new Border
        {
            Height = height,
            Child = child
        });
        border.Classes.Add("screen");
        ToolTip.SetTip(border, tip);
        return border;
    }

    /// <summary>
    /// Starts at 00:00:00 like the main display; styles for the timeText class set its size and
    /// colour.
    /// </summary>
    private static TextBlock TimeText(NameScope scope, string name)
    {
        var text = Named(scope, name, new TextBlock { Text = "00:00:00" });
        text.Classes.Add("timeText");
        return text;
    }

    private static RadioButton ModeRadioButton(NameScope scope, string name, string content, string tip)
    {
        var radioButton = Named(scope, name, new RadioButton
        {
            GroupName = "Mode",
            Content = content,
            VerticalAlignment = VerticalAlignment.Center
        });
        ToolTip.SetTip(radioButton, tip);
        return radioButton;
    }

    /// <summary>
    /// Row and column are Grid attached properties, so they take effect only once the button is
    /// added to a Grid.
    /// </summary>
    private static Button ArrowButton(NameScope scope, string name, int row, int column, string symbol, string tip)
    {
        var button = Named(scope, name, new Button { Content = symbol });
        Grid.SetRow(button, row);
        Grid.SetColumn(button, column);
        button.Classes.Add("arrow");
        ToolTip.SetTip(button, tip);
        return button;
    }

    private static Button ControlButton(NameScope scope, string name, int column, string content, string tip)
    {
        var button = Named(scope, name, new Button
        {
            Content = content,
            Height = 32d,
            HorizontalAlignment = HorizontalAlignment.Stretch
        });
        Grid.SetColumn(button, column);
        ToolTip.SetTip(button, tip);
        return button;
    }

    /// <summary>
    /// In the columns Auto,Auto,*,Auto, the star column absorbs spare width and pushes the address
    /// to the right edge. Rows start invisible, and an invisible child takes no space in the
    /// StackPanel.
    /// </summary>
    private static Grid StatusRow()
    {
        return new Grid
        {
            ColumnDefinitions = new ColumnDefinitions("Auto,Auto,*,Auto"),
            ColumnSpacing = 8d,
            Margin = new Thickness(0d, 4d, 0d, 0d),
            IsVisible = false
        };
    }

    /// <summary>
    /// A white "x" on the red mark shows the not-connected state.
    /// </summary>
    private static TextBlock StatusMarkText(NameScope scope, string name)
    {
        return Named(scope, name, new TextBlock
        {
            Text = "x",
            FontSize = 11d,
            Foreground = new ImmutableSolidColorBrush(0xFFFFFFFFu),
            HorizontalAlignment = HorizontalAlignment.Center,
            VerticalAlignment = VerticalAlignment.Center
        });
    }

    /// <summary>
    /// A fixed 16x16 rounded square in column 0, whose red background is the starting state.
    /// </summary>
    private static Border StatusMark(NameScope scope, string name, string tip, TextBlock text)
    {
        var border = Named(scope, name, new Border
        {
            Width = 16d,
            Height = 16d,
            CornerRadius = new CornerRadius(3d),
            Background = new ImmutableSolidColorBrush(StatusOffColor),
            VerticalAlignment = VerticalAlignment.Center,
            Child = text
        });
        Grid.SetColumn(border, 0);
        ToolTip.SetTip(border, tip);
        return border;
    }

    /// <summary>
    /// The loopback address is the initial text until other code sets a different one.
    /// </summary>
    private static TextBlock AddressText(NameScope scope, string name)
    {
        return Named(scope, name, new TextBlock
        {
            Text = "127.0.0.1",
            FontSize = 13d,
            Foreground = new ImmutableSolidColorBrush(ScreenTextColor),
            HorizontalAlignment = HorizontalAlignment.Center,
            VerticalAlignment = VerticalAlignment.Center
        });
    }

    /// <summary>
    /// A fixed width of 140 in the last Auto column keeps the address box the same size whatever
    /// text it holds, and the hand cursor marks it as clickable.
    /// </summary>
    private static Border AddressBorder(NameScope scope, string name, string tip, TextBlock text)
    {
        var border = Named(scope, name, new Border
        {
            Width = 140d,
            Height = 26d,
            Cursor = new Cursor(StandardCursorType.Hand),
            Child = text
        });
        Grid.SetColumn(border, 3);
        border.Classes.Add("screen");
        ToolTip.SetTip(border, tip);
        return border;
    }
}
