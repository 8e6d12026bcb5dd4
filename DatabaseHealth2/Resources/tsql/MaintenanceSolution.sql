-- MaintenanceSolution: a short stand-in for the third-party maintenance install script (backup,
-- integrity check and index maintenance procedures and jobs) that "Add Ola Scripts" runs in
-- DBHealthHistory. That script can't be had here, so this stand-in installs nothing and says so.
PRINT 'MaintenanceSolution stand-in: the third-party maintenance script is not included; nothing was installed.';
-- DatabaseHealth
