#LID 1033
anthropometric
breastfeeding
certification
recertification
hemoglobin
hematocrit
formula
participant
proxy
