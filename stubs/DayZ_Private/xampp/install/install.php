<?php
// Stand-in for XAMPP's installer: with "usb" it writes the folder it runs in to install\install.sys.
if ($argv[1] == "usb") {
    file_put_contents(__DIR__ . "/install.sys", getcwd());
}
