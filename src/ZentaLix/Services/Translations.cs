/*
 * Holds the interface text for the tool in three languages as one fixed, in-memory table, with no
 * loading or lookup logic beside it. Each row is a tuple whose first slot is the English text, the
 * second the Hungarian and the third the German. The rows cover window titles, button labels,
 * tooltips, file-dialog filters and error messages, including those for the message bar, Excel
 * rows and sending the time to video mixing and graphics tools. Other code reads the table through
 * the public static field, so every caller shares the same array from type initialisation onward.
 */
using System;

namespace ZentaLix.Services;

/// <summary>
/// A felület fordítási táblája: en, hu, de.
/// </summary>
public static class Translations
{
    /// <summary>
    /// Keep the three slots of a row aligned, because every column carries the same {0} or {1}
    /// placeholders and the same \n line breaks. That way the same arguments and layout work
    /// whichever language is chosen. For example, formatting "Display: {0}" and its partners with 2
    /// gives "Display: 2", "Kijelző: 2" or "Bildschirm: 2". Numbers written inside the text follow
    /// each language's own style, so the speed hint shows 1.7% in English but 1,7% in Hungarian and
    /// German. Rows that read the same in all languages, such as "OK" or "ms", still need a full
    /// row so every English text has an entry.
    /// </summary>
    public static readonly (string En, string Hu, string De)[] All = new[]
    {
        ("FENVONEX▶Timer / Settings", "FENVONEX▶Timer / Beállítások", "FENVONEX▶Timer / Einstellungen"),

        ("FENVONEX▶Timer Display", "FENVONEX▶Timer kijelző", "FENVONEX▶Timer Anzeige"),

        ("Color Picker", "Színválasztó", "Farbauswahl"),

        ("Message", "Üzenet", "Nachricht"),
        ("Update", "Frissítés", "Aktualisieren"),

        ("Error", "Hiba", "Fehler"),
        ("Incorrect format", "Hibás formátum", "Ungültiges Format"),
        ("OK", "OK", "OK"),

        ("Cancel", "Mégse", "Abbrechen"),

        ("Close this message", "Az üzenet bezárása", "Diese Nachricht schließen"),
        ("Close this window", "Az ablak bezárása", "Dieses Fenster schließen"),
        ("Open the link in your browser", "A link megnyitása a böngészőben", "Den Link im Browser öffnen"),

        ("Apply the selected color", "A kiválasztott szín alkalmazása", "Die gewählte Farbe übernehmen"),
        ("Close without changing the color", "Bezárás a szín módosítása nélkül", "Schließen, ohne die Farbe zu ändern"),
        ("Select a color", "Válassz színt", "Farbe auswählen"),

        ("Donation", "Támogatás", "Spende"),
        ("Update available", "Frissítés érhető el", "Update verfügbar"),

        ("If you are happy with the software, please support\nthe development with the price of a cake.\n\nClick on the link to donation.",
            "Ha elégedett vagy a szoftverrel, kérlek, támogasd\na fejlesztést egy szelet sütemény árával.\n\nKattints a linkre a támogatáshoz.",
            "Wenn Ihnen die Software gefällt, unterstützen Sie bitte\ndie Entwicklung mit dem Preis eines Stück Kuchens.\n\nKlicken Sie auf den Link, um zu spenden."),
        ("New version is available.\n\nLatest version: {0}\nInstalled version: {1}\n",
            "Új verzió érhető el.\n\nLegújabb verzió: {0}\nTelepített verzió: {1}\n",
            "Eine neue Version ist verfügbar.\n\nNeueste Version: {0}\nInstallierte Version: {1}\n"),

        ("Current timer value\nScroll: ±1 second | Ctrl+Scroll: ±1 minute | Shift+Scroll: ±1 hour\nRight click: Start / Pause",
            "Az időzítő aktuális értéke\nGörgetés: ±1 másodperc | Ctrl+görgetés: ±1 perc | Shift+görgetés: ±1 óra\nJobb klikk: indítás / szünet",
            "Aktueller Timerwert\nScrollen: ±1 Sekunde | Strg+Scrollen: ±1 Minute | Umschalt+Scrollen: ±1 Stunde\nRechtsklick: Start / Pause"),

        ("Timer", "Időzítő", "Timer"),
        ("Countdown from the time set on the right", "Visszaszámlálás a jobb oldalon beállított időtől", "Countdown ab der rechts eingestellten Zeit"),
        ("Timer: +1 hour", "Időzítő: +1 óra", "Timer: +1 Stunde"),
        ("Timer: +1 minute", "Időzítő: +1 perc", "Timer: +1 Minute"),
        ("Timer: +1 second", "Időzítő: +1 másodperc", "Timer: +1 Sekunde"),
        ("Timer: -1 hour", "Időzítő: -1 óra", "Timer: -1 Stunde"),
        ("Timer: -1 minute", "Időzítő: -1 perc", "Timer: -1 Minute"),
        ("Timer: -1 second", "Időzítő: -1 másodperc", "Timer: -1 Sekunde"),

        ("Countdown start value\nScroll: ±1 second | Ctrl+Scroll: ±1 minute | Shift+Scroll: ±1 hour",
            "A visszaszámlálás kezdőértéke\nGörgetés: ±1 másodperc | Ctrl+görgetés: ±1 perc | Shift+görgetés: ±1 óra",
            "Startwert des Countdowns\nScrollen: ±1 Sekunde | Strg+Scrollen: ±1 Minute | Umschalt+Scrollen: ±1 Stunde"),

        ("Stopwatch", "Stopper", "Stoppuhr"),
        ("Count up from 00:00:00", "Számlálás felfelé 00:00:00-tól", "Hochzählen ab 00:00:00"),

        ("Countdown to", "Időpontig", "Countdown bis"),
        ("Countdown to the time of day set on the right", "Visszaszámlálás a jobb oldalon beállított napi időpontig", "Countdown bis zur rechts eingestellten Uhrzeit"),
        ("Countdown to: +1 hour", "Időpontig: +1 óra", "Countdown bis: +1 Stunde"),
        ("Countdown to: +1 minute", "Időpontig: +1 perc", "Countdown bis: +1 Minute"),
        ("Countdown to: +1 second", "Időpontig: +1 másodperc", "Countdown bis: +1 Sekunde"),
        ("Countdown to: -1 hour", "Időpontig: -1 óra", "Countdown bis: -1 Stunde"),
        ("Countdown to: -1 minute", "Időpontig: -1 perc", "Countdown bis: -1 Minute"),
        ("Countdown to: -1 second", "Időpontig: -1 másodperc", "Countdown bis: -1 Sekunde"),

        ("Target time of day\nScroll: ±1 second | Ctrl+Scroll: ±1 minute | Shift+Scroll: ±1 hour",
            "A cél napi időpont\nGörgetés: ±1 másodperc | Ctrl+görgetés: ±1 perc | Shift+görgetés: ±1 óra",
            "Ziel-Uhrzeit\nScrollen: ±1 Sekunde | Strg+Scrollen: ±1 Minute | Umschalt+Scrollen: ±1 Stunde"),

        ("Exact time", "Pontos idő", "Aktuelle Zeit"),
        ("Show the current time of day", "Az aktuális napi idő megjelenítése", "Die aktuelle Uhrzeit anzeigen"),
        ("Current time of day", "Aktuális napi idő", "Aktuelle Uhrzeit"),

        ("Previous Excel row", "Előző Excel sor", "Vorherige Excel-Zeile"),
        ("Next Excel row", "Következő Excel sor", "Nächste Excel-Zeile"),
        ("Click: new Excel | Shift+Click: Reload | Wheel: Change data", "Kattintás: új Excel | Shift+kattintás: újratöltés | Görgetés: adatsor váltása", "Klick: neue Excel-Datei | Umschalt+Klick: neu laden | Mausrad: Zeile wechseln"),
        ("click to load Excel", "kattints az Excel betöltéséhez", "Klicken, um Excel zu laden"),
        ("✅ Excel file reloaded", "✅ Excel fájl újratöltve", "✅ Excel-Datei neu geladen"),
        ("Select an Excel file", "Válassz Excel fájlt", "Excel-Datei auswählen"),
        ("Excel files (*.xlsx)", "Excel fájlok (*.xlsx)", "Excel-Dateien (*.xlsx)"),
        ("An error occurred while loading the Excel file:\n{0}",
            "Hiba történt az Excel fájl betöltésekor:\n{0}",
            "Beim Laden der Excel-Datei ist ein Fehler aufgetreten:\n{0}"),

        ("Display", "Kijelző", "Anzeige"),
        ("Display on", "Kijelző be", "Anzeige ein"),
        ("Display off", "Kijelző ki", "Anzeige aus"),
        ("Display: {0}", "Kijelző: {0}", "Bildschirm: {0}"),
        ("Open / close the timer on the selected display", "Az időzítő megnyitása / bezárása a kiválasztott kijelzőn", "Den Timer auf dem gewählten Bildschirm öffnen / schließen"),
        ("Identify", "Azonosítás", "Identifizieren"),
        ("Show the number of each display for 2 seconds", "Minden kijelző sorszámának megjelenítése 2 másodpercre", "Die Nummer jedes Bildschirms 2 Sekunden lang anzeigen"),
        ("Select the display for the timer", "Az időzítő kijelzőjének kiválasztása", "Bildschirm für den Timer auswählen"),

        ("Start", "Indítás", "Start"),
        ("Start the timer (Space / right click)", "Az időzítő indítása (Szóköz / jobb klikk)", "Den Timer starten (Leertaste / Rechtsklick)"),

        ("Pause", "Szünet", "Pause"),
        ("Pause the timer (Space / right click)", "Az időzítő szüneteltetése (Szóköz / jobb klikk)", "Den Timer pausieren (Leertaste / Rechtsklick)"),

        ("Stop", "Leállítás", "Stopp"),
        ("Stop and reset the timer", "Az időzítő leállítása és nullázása", "Den Timer stoppen und zurücksetzen"),

        ("Message shown at the bottom of the second display", "A második kijelző alján megjelenő üzenet", "Nachricht am unteren Rand des zweiten Bildschirms"),
        ("Type a message...", "Írd be az üzenetet...", "Nachricht eingeben..."),
        ("Message text\nEnter: show / update | Esc: hide", "Az üzenet szövege\nEnter: megjelenítés / frissítés | Esc: elrejtés", "Nachrichtentext\nEnter: anzeigen / aktualisieren | Esc: ausblenden"),

        ("Show", "Megjelenít", "Anzeigen"),
        ("Show or update the message on the second display (Enter)", "Az üzenet megjelenítése vagy frissítése a második kijelzőn (Enter)", "Die Nachricht auf dem zweiten Bildschirm anzeigen oder aktualisieren (Enter)"),

        ("Hide", "Elrejt", "Ausblenden"),
        ("Hide the message from the second display (Esc)", "Az üzenet elrejtése a második kijelzőről (Esc)", "Die Nachricht auf dem zweiten Bildschirm ausblenden (Esc)"),

        ("Settings", "Beállítások", "Einstellungen"),
        ("Open the settings window", "A beállítások ablak megnyitása", "Das Einstellungsfenster öffnen"),

        ("User manual", "Felhasználói kézikönyv", "Benutzerhandbuch"),
        ("FENVONEX Timer - User Manual", "FENVONEX Timer - Felhasználói kézikönyv", "FENVONEX Timer - Benutzerhandbuch"),
        ("Cannot open the user manual.", "A felhasználói kézikönyv nem nyitható meg.", "Das Benutzerhandbuch kann nicht geöffnet werden."),

        ("vMix connection status", "vMix kapcsolat állapota", "vMix-Verbindungsstatus"),
        ("Red: vMix is not available | Green: vMix is connected", "Piros: a vMix nem elérhető | Zöld: a vMix csatlakozva", "Rot: vMix nicht erreichbar | Grün: vMix verbunden"),
        ("vMix IP", "vMix IP", "vMix-IP"),
        ("IP address of vMix (automatic or set manually in Settings)", "A vMix IP címe (automatikus, vagy a Beállításokban kézzel megadott)", "IP-Adresse von vMix (automatisch oder manuell in den Einstellungen)"),
        ("Click: copy vMix URL | Shift+Click: copy API URL\nCtrl+Click: copy and open in browser (only when vMix is connected)",
            "Kattintás: vMix URL másolása | Shift+kattintás: API URL másolása\nCtrl+kattintás: másolás és megnyitás böngészőben (csak csatlakozott vMix esetén)",
            "Klick: vMix-URL kopieren | Umschalt+Klick: API-URL kopieren\nStrg+Klick: kopieren und im Browser öffnen (nur bei verbundenem vMix)"),

        ("The specified time format is invalid. Use: 00:00:00",
            "A megadott időformátum hibás. Használd: 00:00:00",
            "Das angegebene Zeitformat ist ungültig. Verwenden Sie: 00:00:00"),
        ("The 'Countdown to' field contains an incorrect time format. Use: hh:mm:ss.",
            "Az 'Időpontig' mező hibás időformátumot tartalmaz. Használd: óó:pp:mm.",
            "Das Feld 'Countdown bis' enthält ein ungültiges Zeitformat. Verwenden Sie: hh:mm:ss."),
        ("Incorrect time format in Timer.", "Hibás időformátum az Időzítő mezőben.", "Ungültiges Zeitformat im Timer."),
        ("Incorrect time format in Countdown to.", "Hibás időformátum az Időpontig mezőben.", "Ungültiges Zeitformat in 'Countdown bis'."),

        ("Drag with the mouse or use the arrow keys (Shift: faster) to move the timer",
            "Az időzítő mozgatása egérrel húzva vagy a nyílbillentyűkkel (Shift: gyorsabban)",
            "Den Timer mit der Maus ziehen oder mit den Pfeiltasten verschieben (Umschalt: schneller)"),

        ("Language", "Nyelv", "Sprache"),
        ("Language of the user interface and the user manual", "A felhasználói felület és a kézikönyv nyelve", "Sprache der Benutzeroberfläche und des Benutzerhandbuchs"),

        ("Settings of the timer on the second display", "Az időzítő beállításai a második kijelzőn", "Einstellungen des Timers auf dem zweiten Bildschirm"),

        ("Font family of the timer", "Az időzítő betűtípusa", "Schriftart des Timers"),

        ("Size", "Méret", "Größe"),
        ("Font size of the timer", "Az időzítő betűmérete", "Schriftgröße des Timers"),
        ("Font size of the timer\nScroll: ±1 | Ctrl+Scroll: ±5 | Shift+Scroll: ±10", "Az időzítő betűmérete\nGörgetés: ±1 | Ctrl+görgetés: ±5 | Shift+görgetés: ±10", "Schriftgröße des Timers\nScrollen: ±1 | Strg+Scrollen: ±5 | Umschalt+Scrollen: ±10"),
        ("Font size of the timer (max {0}: 95% of the display width)\nScroll: ±1 | Ctrl+Scroll: ±5 | Shift+Scroll: ±10", "Az időzítő betűmérete (max. {0}: a kijelző szélességének 95%-a)\nGörgetés: ±1 | Ctrl+görgetés: ±5 | Shift+görgetés: ±10", "Schriftgröße des Timers (max. {0}: 95 % der Bildschirmbreite)\nScrollen: ±1 | Strg+Scrollen: ±5 | Umschalt+Scrollen: ±10"),

        ("Color", "Szín", "Farbe"),
        ("Font color of the timer", "Az időzítő betűszíne", "Schriftfarbe des Timers"),
        ("Select the font color of the timer", "Az időzítő betűszínének kiválasztása", "Schriftfarbe des Timers auswählen"),

        ("Background color", "Háttérszín", "Hintergrundfarbe"),
        ("Background color of the second display", "A második kijelző háttérszíne", "Hintergrundfarbe des zweiten Bildschirms"),
        ("Select the background color of the second display", "A második kijelző háttérszínének kiválasztása", "Hintergrundfarbe des zweiten Bildschirms auswählen"),

        ("Background image", "Háttérkép", "Hintergrundbild"),
        ("Background image of the second display (centered, not scaled)", "A második kijelző háttérképe (középre igazítva, méretezés nélkül)", "Hintergrundbild des zweiten Bildschirms (zentriert, nicht skaliert)"),
        ("Clear", "Törlés", "Entfernen"),
        ("Remove the background image", "A háttérkép eltávolítása", "Das Hintergrundbild entfernen"),
        ("Select image", "Kép kiválasztása", "Bild auswählen"),
        ("Select a background image (JPG or PNG)", "Háttérkép kiválasztása (JPG vagy PNG)", "Ein Hintergrundbild auswählen (JPG oder PNG)"),
        ("Select an image", "Válassz képet", "Bild auswählen"),
        ("Image Files (*.jpg;*.png)", "Képfájlok (*.jpg;*.png)", "Bilddateien (*.jpg;*.png)"),
        ("Background image refresh in every", "Háttérkép frissítése minden", "Hintergrundbild aktualisieren alle"),
        ("Reload the background image when the file changes", "A háttérkép újratöltése, ha a fájl megváltozik", "Das Hintergrundbild neu laden, wenn sich die Datei ändert"),
        ("Refresh interval in milliseconds (500 - 9000)\nScroll: ±50 | Shift+Scroll: ±1000 | Enter: apply", "Frissítési gyakoriság ezredmásodpercben (500 - 9000)\nGörgetés: ±50 | Shift+görgetés: ±1000 | Enter: alkalmazás", "Aktualisierungsintervall in Millisekunden (500 - 9000)\nScrollen: ±50 | Umschalt+Scrollen: ±1000 | Enter: übernehmen"),
        ("ms", "ms", "ms"),
        ("Milliseconds", "Ezredmásodperc", "Millisekunden"),
        ("Enable automatic background image refresh", "A háttérkép automatikus frissítésének bekapcsolása", "Automatische Aktualisierung des Hintergrundbilds aktivieren"),

        ("Align timer to centre", "Időzítő középre igazítása", "Timer zentrieren"),
        ("Place the timer in the centre of the second display", "Az időzítő elhelyezése a második kijelző közepén", "Den Timer in der Mitte des zweiten Bildschirms platzieren"),

        ("Flashes when the time is up", "Villog, ha lejárt az idő", "Blinkt, wenn die Zeit abgelaufen ist"),
        ("The timer flashes on the second display when the countdown ends", "Az időzítő villog a második kijelzőn, amikor a visszaszámlálás véget ér", "Der Timer blinkt auf dem zweiten Bildschirm, wenn der Countdown endet"),

        ("Speed of the timer and stopwatch (%):", "Az időzítő és a stopper sebessége (%):", "Geschwindigkeit von Timer und Stoppuhr (%):"),
        (" 1.7% difference = 1 minute in 1 hour\n 3.4% difference = 2 minute in 1 hour\n 5.0% difference = 3 minute in 1 hour\n Use Shift + scroll to adjust faster",
            " 1,7% eltérés = 1 perc 1 óra alatt\n 3,4% eltérés = 2 perc 1 óra alatt\n 5,0% eltérés = 3 perc 1 óra alatt\n Shift + görgetéssel gyorsabban állítható",
            " 1,7 % Abweichung = 1 Minute pro Stunde\n 3,4 % Abweichung = 2 Minuten pro Stunde\n 5,0 % Abweichung = 3 Minuten pro Stunde\n Mit Umschalt + Scrollen schneller einstellen"),
        ("Speed in percent (50 - 200)\nScroll: ±0.1 | Shift+Scroll: ±10 | Enter: apply", "Sebesség százalékban (50 - 200)\nGörgetés: ±0,1 | Shift+görgetés: ±10 | Enter: alkalmazás", "Geschwindigkeit in Prozent (50 - 200)\nScrollen: ±0,1 | Umschalt+Scrollen: ±10 | Enter: übernehmen"),
        ("Invalid number format.", "Hibás számformátum.", "Ungültiges Zahlenformat."),

        ("Settings of the message bar on the second display", "Az üzenetsáv beállításai a második kijelzőn", "Einstellungen der Nachrichtenleiste auf dem zweiten Bildschirm"),
        ("Font family of the message", "Az üzenet betűtípusa", "Schriftart der Nachricht"),
        ("Font size of the message", "Az üzenet betűmérete", "Schriftgröße der Nachricht"),
        ("Font size of the message\nScroll: ±1 | Ctrl+Scroll: ±5 | Shift+Scroll: ±10", "Az üzenet betűmérete\nGörgetés: ±1 | Ctrl+görgetés: ±5 | Shift+görgetés: ±10", "Schriftgröße der Nachricht\nScrollen: ±1 | Strg+Scrollen: ±5 | Umschalt+Scrollen: ±10"),
        ("Font color of the message", "Az üzenet betűszíne", "Schriftfarbe der Nachricht"),
        ("Select the font color of the message", "Az üzenet betűszínének kiválasztása", "Schriftfarbe der Nachricht auswählen"),
        ("Background bar color", "Háttérsáv színe", "Farbe der Hintergrundleiste"),
        ("Color and transparency of the bar behind the message", "Az üzenet mögötti sáv színe és átlátszósága", "Farbe und Transparenz der Leiste hinter der Nachricht"),
        ("Select the color and transparency of the message bar", "Az üzenetsáv színének és átlátszóságának kiválasztása", "Farbe und Transparenz der Nachrichtenleiste auswählen"),

        ("Flashing", "Villogás", "Blinken"),
        ("Flashing of the message bar", "Az üzenetsáv villogása", "Blinken der Nachrichtenleiste"),
        ("Off, 3 times when shown or updated, or continuously", "Ki, 3-szor megjelenítéskor vagy frissítéskor, vagy folyamatosan", "Aus, 3-mal beim Anzeigen oder Aktualisieren, oder dauerhaft"),
        ("Off", "Ki", "Aus"),
        ("3 times when shown", "3-szor megjelenéskor", "3-mal beim Anzeigen"),
        ("Continuous", "Folyamatos", "Dauerhaft"),

        ("vMix", "vMix", "vMix"),
        ("Send the timer value to a vMix title", "Az időzítő értékének küldése vMix feliratba", "Den Timerwert an einen vMix-Titel senden"),
        ("Send to vMix", "Küldés vMix-be", "An vMix senden"),
        ("Enable sending the timer value to vMix", "Az időzítő értékének vMix-be küldése", "Senden des Timerwerts an vMix aktivieren"),
        ("Address of the computer running vMix", "A vMix-et futtató számítógép címe", "Adresse des Computers, auf dem vMix läuft"),
        ("IP address of vMix (optional :port, default 8088)\nLeave empty for the automatic IP | Enter: apply", "A vMix IP címe (opcionálisan :port, alapértelmezett 8088)\nÜresen hagyva automatikus IP | Enter: alkalmazás", "IP-Adresse von vMix (optional :Port, Standard 8088)\nLeer lassen für die automatische IP | Enter: übernehmen"),
        ("Auto", "Auto", "Auto"),
        ("Use the automatically detected IP address of this computer", "A számítógép automatikusan felismert IP címének használata", "Die automatisch erkannte IP-Adresse dieses Computers verwenden"),
        ("{0} (auto)", "{0} (auto)", "{0} (auto)"),
        ("Title input", "Felirat input", "Titel-Input"),
        ("vMix title input that receives the timer value", "Az időzítő értékét fogadó vMix felirat input", "vMix-Titel-Input, der den Timerwert erhält"),
        ("No title input found", "Nincs felirat input", "Kein Titel-Input gefunden"),
        ("Select a title input of vMix (read from the vMix API)", "vMix felirat input kiválasztása (a vMix API-ból olvasva)", "Einen Titel-Input von vMix auswählen (aus der vMix-API gelesen)"),
        ("Reload the title inputs from vMix", "A felirat inputok újratöltése a vMix-ből", "Die Titel-Inputs aus vMix neu laden"),
        ("Text field", "Szövegmező", "Textfeld"),
        ("Text field of the title that receives the timer value", "A felirat szövegmezője, amely az időzítő értékét kapja", "Textfeld des Titels, das den Timerwert erhält"),
        ("Select the text field of the vMix title that receives the timer value", "Az időzítő értékét fogadó vMix szövegmező kiválasztása", "Das Textfeld des vMix-Titels auswählen, das den Timerwert erhält"),
        ("Result of the last vMix query", "Az utolsó vMix lekérdezés eredménye", "Ergebnis der letzten vMix-Abfrage"),
        ("vMix is not available at {0}", "A vMix nem érhető el itt: {0}", "vMix ist unter {0} nicht erreichbar"),
        ("No title input found in vMix", "Nincs felirat input a vMix-ben", "Kein Titel-Input in vMix gefunden"),
        ("The saved input \"{0}\" is not found in vMix", "A mentett \"{0}\" input nem található a vMix-ben", "Der gespeicherte Input \"{0}\" wurde in vMix nicht gefunden"),
        ("Invalid vMix address. Use for example: 192.168.1.10 or 192.168.1.10:8088",
            "Hibás vMix cím. Példa: 192.168.1.10 vagy 192.168.1.10:8088",
            "Ungültige vMix-Adresse. Beispiel: 192.168.1.10 oder 192.168.1.10:8088"),
        ("Only minutes and seconds", "Csak perc és másodperc", "Nur Minuten und Sekunden"),
        ("Send only mm:ss to vMix", "Csak pp:mm küldése a vMix-nek", "Nur mm:ss an vMix senden"),
        ("Click to show or hide the settings", "Kattintás: a beállítások megjelenítése vagy elrejtése", "Klicken: Einstellungen ein- oder ausblenden"),

        // FENVONEX Titler
        ("FENVONEX Titler", "FENVONEX Titler", "FENVONEX Titler"),
        ("Send the timer value to a FENVONEX Titler text block", "Az időzítő értékének küldése egy FENVONEX Titler textblockba", "Den Timerwert an einen FENVONEX-Titler-Textblock senden"),
        ("Send to FENVONEX Titler", "Küldés FENVONEX Titlerbe", "An FENVONEX Titler senden"),
        ("Enable sending the timer value to FENVONEX Titler", "Az időzítő értékének FENVONEX Titlerbe küldése", "Senden des Timerwerts an FENVONEX Titler aktivieren"),
        ("Address of the computer running FENVONEX Titler", "A FENVONEX Titlert futtató számítógép címe", "Adresse des Computers, auf dem FENVONEX Titler läuft"),
        ("IP address of FENVONEX Titler (optional :port, default 5005)\nLeave empty for the automatic IP | Enter: apply", "A FENVONEX Titler IP címe (opcionálisan :port, alapértelmezett 5005)\nÜresen hagyva automatikus IP | Enter: alkalmazás", "IP-Adresse von FENVONEX Titler (optional :Port, Standard 5005)\nLeer lassen für die automatische IP | Enter: übernehmen"),
        ("Control key", "Vezérlő kulcs", "Steuerschlüssel"),
        ("Key of the FENVONEX Titler remote control (only if set in FENVONEX Titler)", "A FENVONEX Titler távvezérlésének kulcsa (csak ha a FENVONEX Titlerben be van állítva)", "Schlüssel der FENVONEX-Titler-Fernsteuerung (nur wenn in FENVONEX Titler festgelegt)"),
        ("Key of the FENVONEX Titler remote control, leave empty if FENVONEX Titler has no key | Enter: apply", "A FENVONEX Titler távvezérlésének kulcsa, üresen hagyva, ha a FENVONEX Titlerben nincs kulcs | Enter: alkalmazás", "Schlüssel der FENVONEX-Titler-Fernsteuerung, leer lassen, wenn FENVONEX Titler keinen Schlüssel hat | Enter: übernehmen"),
        ("Template", "Template", "Template"),
        ("FENVONEX Titler template that receives the timer value", "Az időzítő értékét fogadó FENVONEX Titler template", "FENVONEX-Titler-Template, das den Timerwert erhält"),
        ("No template with a text block", "Nincs textblockot tartalmazó template", "Kein Template mit Textblock"),
        ("Select a loaded FENVONEX Titler template that contains a text block (read from /json)", "Egy betöltött, textblockot tartalmazó FENVONEX Titler template kiválasztása (a /json-ból olvasva)", "Ein geladenes FENVONEX-Titler-Template mit Textblock auswählen (aus /json gelesen)"),
        ("Reload the templates from FENVONEX Titler", "A template-ek újratöltése a FENVONEX Titlerből", "Die Templates aus FENVONEX Titler neu laden"),
        ("Text block", "Textblock", "Textblock"),
        ("Text block module of the template that receives the timer value", "A template időzítő értékét fogadó textblock modulja", "Textblock-Modul des Templates, das den Timerwert erhält"),
        ("Select the text block module that receives the timer value", "Az időzítő értékét fogadó textblock modul kiválasztása", "Das Textblock-Modul auswählen, das den Timerwert erhält"),
        ("Result of the last FENVONEX Titler query", "Az utolsó FENVONEX Titler lekérdezés eredménye", "Ergebnis der letzten FENVONEX-Titler-Abfrage"),
        ("FENVONEX Titler is not available at {0}", "A FENVONEX Titler nem érhető el itt: {0}", "FENVONEX Titler ist unter {0} nicht erreichbar"),
        ("No loaded template with a text block found in FENVONEX Titler", "Nincs betöltött, textblockot tartalmazó template a FENVONEX Titlerben", "Kein geladenes Template mit Textblock in FENVONEX Titler gefunden"),
        ("The saved template \"{0}\" is not loaded in FENVONEX Titler", "A mentett \"{0}\" template nincs betöltve a FENVONEX Titlerben", "Das gespeicherte Template \"{0}\" ist in FENVONEX Titler nicht geladen"),
        ("Invalid FENVONEX Titler address. Use for example: 192.168.1.10 or 192.168.1.10:5005",
            "Hibás FENVONEX Titler cím. Példa: 192.168.1.10 vagy 192.168.1.10:5005",
            "Ungültige FENVONEX-Titler-Adresse. Beispiel: 192.168.1.10 oder 192.168.1.10:5005"),
        ("Send only mm:ss to FENVONEX Titler", "Csak pp:mm küldése a FENVONEX Titlernek", "Nur mm:ss an FENVONEX Titler senden"),
        ("FENVONEX Titler connection status", "FENVONEX Titler kapcsolat állapota", "FENVONEX-Titler-Verbindungsstatus"),
        ("Red: FENVONEX Titler is not available | Green: FENVONEX Titler is connected", "Piros: a FENVONEX Titler nem elérhető | Zöld: a FENVONEX Titler csatlakozva", "Rot: FENVONEX Titler nicht erreichbar | Grün: FENVONEX Titler verbunden"),
        ("FENVONEX Titler IP", "FENVONEX Titler IP", "FENVONEX-Titler-IP"),
        ("IP address of FENVONEX Titler (automatic or set manually in Settings)", "A FENVONEX Titler IP címe (automatikus, vagy a Beállításokban kézzel megadott)", "IP-Adresse von FENVONEX Titler (automatisch oder manuell in den Einstellungen)"),
        ("Click: copy the FENVONEX Titler web panel URL | Shift+Click: copy the /json URL\nCtrl+Click: copy and open the /RemoteTemplates page in browser (only when FENVONEX Titler is connected)",
            "Kattintás: a FENVONEX Titler web panel URL másolása | Shift+kattintás: a /json URL másolása\nCtrl+kattintás: a /RemoteTemplates oldal másolása és megnyitása böngészőben (csak csatlakozott FENVONEX Titler esetén)",
            "Klick: URL des FENVONEX-Titler-Webpanels kopieren | Umschalt+Klick: /json-URL kopieren\nStrg+Klick: die Seite /RemoteTemplates kopieren und im Browser öffnen (nur bei verbundenem FENVONEX Titler)"),

        // H2R Graphics
        ("H2R", "H2R", "H2R"),
        ("Send the timer value to H2R Graphics", "Az időzítő értékének küldése a H2R Graphics-ba", "Den Timerwert an H2R Graphics senden"),
        ("Send to H2R", "Küldés H2R-be", "An H2R senden"),
        ("Enable sending the timer value to H2R Graphics", "Az időzítő értékének H2R Graphics-ba küldése", "Senden des Timerwerts an H2R Graphics aktivieren"),
        ("Project name", "Projekt neve", "Projektname"),
        ("H2R Graphics project", "H2R Graphics projekt", "H2R-Graphics-Projekt"),
        ("Select the H2R Graphics project", "A H2R Graphics projekt kiválasztása", "Das H2R-Graphics-Projekt auswählen"),
        ("Content", "Tartalom", "Inhalt"),
        ("H2R graphic that receives the timer value", "Az időzítő értékét fogadó H2R grafika", "H2R-Grafik, die den Timerwert erhält"),
        ("Select the H2R graphic (large text or message)", "A H2R grafika kiválasztása (nagy szöveg vagy üzenet)", "Die H2R-Grafik auswählen (großer Text oder Nachricht)"),
        ("Text field of the selected H2R graphic", "A kiválasztott H2R grafika szövegmezője", "Textfeld der gewählten H2R-Grafik"),
        ("Display content", "Tartalom megjelenítése", "Inhalt anzeigen"),
        ("Show or hide the selected H2R graphic", "A kiválasztott H2R grafika megjelenítése vagy elrejtése", "Die gewählte H2R-Grafik ein- oder ausblenden"),
        ("Show the selected H2R graphic", "A kiválasztott H2R grafika megjelenítése", "Die gewählte H2R-Grafik einblenden"),
        ("Hide the selected H2R graphic", "A kiválasztott H2R grafika elrejtése", "Die gewählte H2R-Grafik ausblenden"),
        ("Send only mm:ss to H2R", "Csak pp:mm küldése a H2R-nek", "Nur mm:ss an H2R senden"),
        ("Refresh projects", "Projektek frissítése", "Projekte aktualisieren"),
        ("Reload the project list from H2R Graphics (localhost:4001)", "A projektlista újratöltése a H2R Graphics-ból (localhost:4001)", "Die Projektliste aus H2R Graphics neu laden (localhost:4001)"),
    };
}
