' Stand-in placeholder for LiveSwitch (see README): filled from the callers in src/.
